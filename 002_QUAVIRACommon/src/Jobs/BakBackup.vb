' Runs a BAK backup through JobHelper. The helper is built from the scheduled job's data row, the
' target database service and both credential sets that BaseJob holds, and it reports progress
' back through AddInfo, passed in as a callback.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Structures

Namespace Jobs
  Public Class BakBackup : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobHelperResult As JobHelperResult
      Dim jobHelper As JobHelper

#Region " BAKBackup "

      jobHelper = New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, _fromAppDBCredentials, _toAppDBCredentials)

      ' Only a critical error aborts; any non-critical outcome from the helper still ends in
      ' JobCompletionResult.
      jobHelperResult = jobHelper.BAKBackup(AddressOf AddInfo, False)
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult.CriticalErrorMessage)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
