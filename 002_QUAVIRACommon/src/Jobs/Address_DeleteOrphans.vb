' Runs one data-layer routine, Address_DeleteOrphans, and turns its ProcResult into the job
' outcome. It logs the EXEC line first, stops with the failure result if the call fails, and
' otherwise logs any information text before completing.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Address_DeleteOrphans : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim procResult As ProcResult

#Region " ProcessAddress_DeleteOrphans "

      AddInfo("EXEC usp_ProcessAddress_DeleteOrphans")

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_DeleteOrphans.Execute
      ' Returning here skips the information log and JobCompletionResult, so a failed run reports
      ' only what Result builds from procResult.
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
