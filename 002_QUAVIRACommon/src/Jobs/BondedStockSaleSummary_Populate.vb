' Runs the data-layer BondedStockSaleSummary_Populate routine with no arguments. It logs the EXEC
' line, returns the failure result if the call fails, and otherwise logs any information text
' returned before reporting completion.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class BondedStockSaleSummary_Populate : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim procResult As ProcResult

#Region " ProcessBondedStockSaleSummary_Populate "

      AddInfo("EXEC usp_ProcessBondedStockSaleSummary_Populate")

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Populate.Execute
      ' The early return means the information text of a failed call is not logged here.
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
