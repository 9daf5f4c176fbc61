Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports EventStatus = QUAVIRA.Common.DAL.Constants.Enums.EventStatus
Imports EventType = QUAVIRA.Common.DAL.Constants.Enums.EventType
Imports Fields = QUAVIRA.Common.DAL.Silos.DBScheduleJob.Fields

Namespace Jobs

    ''' <summary>
    ''' Jobs run as JobManager runs them, from their DBScheduleJob row; none of these depends on a
    ''' database answering. They share RENNONOR.DataLayer, so they run in its collection.
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class JobTests

        ''' <summary>
        ''' Gives RENNONOR.DataLayer an AppDBService only when none is set yet, so the jobs built
        ''' below find a data layer without any connection being opened here. Another class in the
        ''' same collection may already have put its own there, and that one is kept.
        ''' </summary>
        Shared Sub New()
            If RENNONOR.DataLayer Is Nothing Then RENNONOR.DataLayer = New AppDBService()
        End Sub

        ''' <summary>
        ''' Runs a job the way its schedule row would drive it. The row's JOBNAME is the job type's
        ''' own name, and the parameter text and backup folder are set only when given. The job is
        ''' created by reflection from a JobExecution over that row, and TryExecute's result is
        ''' returned without a connection.
        ''' </summary>
        Private Shared Function Run(Of TJob As BaseJob)(eventType As EventType, parameterText As String, Optional backupFileFolder As String = Nothing) As JobExecutionResult
            Dim table As New DataTable
            ' Text, integer and boolean columns are added separately so each field has the type
            ' the job reads it as.
            For Each name In {Fields.JOBNAME, Fields.JOBDISPLAYNAME, Fields.PARAMETERTEXT, Fields.BACKUPFILEFOLDER, Fields.TODATABASENAME, Fields.FROMDATABASENAME, Fields.FROMSERVERSHORTNAME}
                table.Columns.Add(name, GetType(String))
            Next
            For Each name In {Fields.JOBID, Fields.OPERATIONSUBTYPEID, Fields.REQUESTEDBYUID}
                table.Columns.Add(name, GetType(Integer))
            Next
            table.Columns.Add(Fields.ISIMMEDIATE, GetType(Boolean))
            ' Rows.Add() with no values leaves every field DBNull, so any field not set below
            ' reads as null rather than as an empty string or zero.
            Dim row As DataRow = table.Rows.Add()
            row(Fields.JOBNAME) = GetType(TJob).Name
            ' A Nothing argument leaves the column DBNull, which is how a job with no parameters
            ' or no backup folder sees its row.
            If parameterText IsNot Nothing Then row(Fields.PARAMETERTEXT) = parameterText
            If backupFileFolder IsNot Nothing Then row(Fields.BACKUPFILEFOLDER) = backupFileFolder

            Dim execution As New JobExecution(eventType, Nothing, row, Nothing, Nothing, Nothing, Nothing)
            ' TJob needs a public constructor that takes a JobExecution. A job without one fails
            ' here with MissingMethodException before anything runs.
            Dim job As BaseJob = CType(Activator.CreateInstance(GetType(TJob), execution), BaseJob)
            Return job.TryExecute(Nothing)
        End Function

        <Fact>
        Public Sub AJobReadsItsParametersFromTheJsonText()
            ' The JSON number 42 and boolean true are expected in the notes as "@ProductID = 42"
            ' and "@IsOvernight = True", showing how each parameter was read from the text.
            Dim result = Run(Of Product_CalcAvgCostPrice)(EventType.Local, "{""ProductID"":42,""IsOvernight"":true}")

            Assert.Contains("@ProductID = 42", result.NotesText)
            Assert.Contains("@IsOvernight = True", result.NotesText)
        End Sub

        <Fact>
        Public Sub AQueuedTimeBasedRunIgnoresItsOtherParameters()
            ' An Immediate run whose text sets IsTimeBasedSchedule is expected to pass ProductID
            ' as NULL even though the JSON gives 7, and IsScheduled as True.
            Dim result = Run(Of Movement_PopulateCurrentStock)(EventType.Immediate, "{""IsTimeBasedSchedule"":true,""ProductID"":7}")

            Assert.Contains("@ProductID = NULL", result.NotesText)
            Assert.Contains("@IsScheduled = True", result.NotesText)
        End Sub

        <Fact>
        Public Sub AFailedStepAbortsTheJobWithItsError()
            ' Neither parameter text nor backup folder is given. The step that needs the folder
            ' must end the whole job as AbortedWithCriticalError and carry its message.
            Dim result = Run(Of BakBackup)(EventType.Flagged, Nothing)

            Assert.Equal(EventStatus.AbortedWithCriticalError, result.Result)
            Assert.Contains("Backup File Folder has not been set", result.JobErrorMessage)
        End Sub

        <Fact>
        Public Sub ManageBackupsDeletesOnlyBackupFilesPastTheirRetention()
            ' The GUID in "N" form (32 hex digits) makes the folder unique to this run, so no
            ' other run's files are counted.
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), $"Backups_{Guid.NewGuid():N}")
            IO.Directory.CreateDirectory(folder)
            For Each name In {"old.bak", "old.txt", "new.bak.gz"}
                Dim path As String = IO.Path.Combine(folder, name)
                IO.File.WriteAllText(path, name)
                ' Only the two "old" files are backdated 20 days, past the 14-day retention passed
                ' below. The expected outcome is that old.bak is removed, old.txt stays because it
                ' is no backup file, and new.bak.gz stays because it is still recent.
                If name.StartsWith("old") Then
                    IO.File.SetCreationTime(path, Date.Now.AddDays(-20))
                    IO.File.SetLastWriteTime(path, Date.Now.AddDays(-20))
                End If
            Next

            Dim result = Run(Of ManageBackups)(EventType.Schedule, "{""BackupRetentionDays"":14}", folder)
            ' The names are sorted so the comparison with the expected array does not depend on
            ' the order the directory lists them in.
            Dim left = IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
            ' The folder is deleted before the assertions, so a failed assertion does not leave it
            ' behind.
            IO.Directory.Delete(folder, True)

            Assert.Equal(EventStatus.Completed, result.Result)
            Assert.Equal({"new.bak.gz", "old.txt"}, left)
        End Sub

    End Class

End Namespace
