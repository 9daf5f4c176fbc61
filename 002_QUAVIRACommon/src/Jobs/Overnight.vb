' Runs the data-layer Overnight routine with no arguments after logging the system procedure name.
' A failed ProcResult ends the job with its result, and otherwise any information text is logged
' and the job completes.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Overnight : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim procResult As ProcResult

#Region " ProcessOvernight "

      AddInfo("EXEC usp_System_ProcessOvernight")

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Overnight.Execute
      ' The information log is skipped on failure.
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
