' Runs the data-layer DBUser_DeleteIsNotVerified routine with no arguments, logging the
' permissions procedure name first. A failed ProcResult ends the job with its result, and
' otherwise any information text is logged before completion.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class DBUser_DeleteIsNotVerified : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim procResult As ProcResult

#Region " ProcessDBUser_DeleteIsNotVerified "

      AddInfo("EXEC usp_Permissions_ProcessDBUser_DeleteIsNotVerified")

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_DeleteIsNotVerified.Execute
      ' The early return skips logging of information text when the call fails.
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
