Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Structures

Namespace Jobs
  ''' <summary>
  ''' Deletes the backup files (.bacpac, .bak, .zip, .gz) in the job's BACKUPFILEFOLDER that are
  ''' older than the BackupRetentionDays given in its parameters, e.g. {"BackupRetentionDays":14}.
  ''' </summary>
  Public Class ManageBackups : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobHelperResult As JobHelperResult

#Region " ManageBackups "

      ' The folder comes from the schedule row itself, not from the JSON parameters; an unset
      ' value aborts the run before anything is deleted.
      Dim backupFileFolder As String = _jobExecution.DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.BACKUPFILEFOLDER)
      If backupFileFolder Is Nothing Then Return Result($"{AN_ERROR_OCCURRED_WHILE} managing backups: Backup File Folder has not been set")

      ' Read as Integer? so a missing parameter can be told apart from zero days; without a value
      ' the run aborts.
      Dim backupRetentionDays As Integer? = GetParameter(Of Integer?)("BackupRetentionDays")
      If Not backupRetentionDays.HasValue Then Return Result($"{AN_ERROR_OCCURRED_WHILE} managing backups: BackupRetentionDays has not been set in the job's parameters")

      ' Writing the notes now, with the time, shows the start in the EventLog before a possibly
      ' long deletion.
      AddInfo($"Deleting Backup Files older than {backupRetentionDays} days from {backupFileFolder} ...", True, True)

      ' AddInfo is handed over so the helper's messages land in this run's notes.
      jobHelperResult = JobHelper.ManageBackups(AddressOf AddInfo, backupFileFolder, backupRetentionDays.Value)
      ' Result marks the run AbortedWithCriticalError with the helper's message and saves the
      ' notes.
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
