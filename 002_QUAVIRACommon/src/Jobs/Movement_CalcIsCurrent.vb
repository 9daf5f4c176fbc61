' Runs the data-layer Movement_CalcIsCurrent routine with no arguments. The EXEC line is logged, a
' failed ProcResult becomes the job result, and a successful call has any information text logged
' before the job completes.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Movement_CalcIsCurrent : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim procResult As ProcResult

#Region " ProcessMovement_CalcIsCurrent "

      AddInfo("EXEC usp_ProcessMovement_CalcIsCurrent")

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CalcIsCurrent.Execute
      ' The information log is reached only when the call succeeded.
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
