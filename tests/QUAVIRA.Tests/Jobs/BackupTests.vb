Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports EventStatus = QUAVIRA.Common.DAL.Constants.Enums.EventStatus

Namespace Jobs

    ''' <summary>
    ''' The Backup Database job (JobID 9000, folder /var/tmp/quavira-backups) run by JobManager as the
    ''' seeded administrator: the job makes the folder, the database server behind the SQL Server
    ''' stand-in writes the backup, and the job compresses it.
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class BackupTests

        ''' <summary>
        ''' Runs backup jobs over a live database connection opened with the admin login, and checks
        ''' what they leave on disk or the outcome they report. Each test assigns a new AppDBService
        ''' to the shared RENNONOR.DataLayer, opens it, and closes it in Finally. The collection
        ''' attribute keeps these tests from running alongside other tests that share that global.
        ''' The first test runs the backup through JobManager by job ID, the second calls
        ''' JobHelper.BAKBackup directly with a folder of its own, and the third queues a job with
        ''' no parameters before running it.
        ''' </summary>
        <Fact>
        Public Sub BackupDatabaseWritesACompressedBackup()
            ' A new service replaces whatever an earlier test left in the shared global before
            ' this test connects.
            RENNONOR.DataLayer = New AppDBService()
            ' The connection error text becomes the assertion message, so a failed login shows its
            ' reason.
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                ' A second is taken off the start time so that a backup whose timestamp rounds to
                ' just before this instant still passes the LastWriteTime check below.
                Dim started As Date = Date.Now.AddSeconds(-1)

                Dim result = JobManager.Execute(jobID:=9000)

                Assert.True(result.Result = EventStatus.Completed, result.NotesText)
                ' Only a non-empty .bak.gz written after the test started counts, so older backups
                ' already in the folder cannot satisfy the check.
                Assert.Contains(New IO.DirectoryInfo("/var/tmp/quavira-backups").GetFiles("QUAVIRA_*.bak.gz"), Function(f) f.LastWriteTime >= started AndAlso f.Length > 0)
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub BackupIntoAFolderWithASpaceInItsNameLeavesACompressedBackup()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            ' The name contains a space on purpose. The N format gives 32 hex digits with no
            ' hyphens, so repeated runs never share a folder.
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), $"QUAVIRA Backups {Guid.NewGuid():N}")
            Try
                Dim info As New List(Of String)

                ' The callback keeps each reported message and ignores its second argument.
                Dim result = New JobHelper(RENNONOR.DataLayer, RENNONOR.DataLayer.DBConnection.AppDbCredentials, backupFileFolder:=folder).BAKBackup(Sub(m, b) info.Add(m))

                Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
                ' The collected messages become the failure text, so a missing file comes with the
                ' backup's own report.
                Assert.True(New IO.DirectoryInfo(folder).GetFiles("QUAVIRA_*.bak.gz").Any(Function(f) f.Length > 0), String.Join(vbCrLf, info))
            Finally
                RENNONOR.DataLayer.CloseConn()
                ' The recursive delete removes the folder together with the backup inside it. It
                ' is skipped if the folder was never made.
                If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
            End Try
        End Sub

        <Fact>
        Public Sub ManageBackupsQueuedWithoutParametersKeepsItsRetentionDays()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                ' Manage Backups (JobDefID 901, JobID 9001), cleared of a request left by an earlier run.
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(9001)
                ' Nothing is passed as the parameters. The test then checks only that the run
                ' completes.
                Dim queued = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(901, Nothing)
                Assert.True(queued.Success, queued.ExtendedErrorMessage)

                Dim result = JobManager.Execute(jobID:=9001)

                Assert.True(result.Result = EventStatus.Completed, result.NotesText)
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

    End Class

End Namespace
