Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.JobManagerService
Imports EventStatus = QUAVIRA.Common.DAL.Constants.Enums.EventStatus
Imports EventType = QUAVIRA.Common.DAL.Constants.Enums.EventType
Imports Fields = QUAVIRA.Common.DAL.Silos.EventLog_List.Fields

Namespace Jobs

    ''' <summary>
    ''' The Job Manager Service against the database, through the SQL Server stand-in (both started by
    ''' ./start --services), as the seeded administrator.
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class JobManagerServiceTests

        ''' <summary>
        ''' Tests the queue of immediate job requests and the Job Manager Service poll against the
        ''' database, using job 1616 (definition 278) throughout. Each test replaces the shared
        ''' RENNONOR.DataLayer, opens it with the admin login, resets job 1616 so no request from an
        ''' earlier run remains, and closes the connection in Finally. Requests are made with
        ''' DBSchedule_Immediate. Runs come either from JobManagerService.Poll or from
        ''' JobManager.Execute with schedule arguments. The outcome is read back from the event log
        ''' through LastRun. Together the tests fix who a run is logged under, that a job is queued
        ''' only once, and when its request flag is cleared.
        ''' </summary>
        <Fact>
        Public Sub AJobQueuedAsImmediateIsRunByOnePoll()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                ' Login Session Overnight (JobDefID 278, JobID 1616), cleared of a request left by an earlier run.
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                ' Queues an immediate run of definition 278. The reset above keeps this from
                ' counting as a repeat request.
                Dim queued = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing)
                Assert.True(queued.Success, queued.ExtendedErrorMessage)

                ' Read before polling so the new run can be told apart by a larger EVENTLOGID. It
                ' is Nothing if job 1616 has no event yet.
                Dim before As DataRow = LastRun()
                Dim service As New JobManagerService.JobManagerService("Job Manager Service")
                ' The check is at least one rather than exactly one, because other jobs may be due
                ' at the same time.
                Assert.True(service.Poll() >= 1)

                Dim run As DataRow = LastRun()
                ' LastRun takes the first matching row, so this comparison treats the list's first
                ' row for the job as its latest event.
                Assert.True(before Is Nothing OrElse run.Field(Of Integer)(Fields.EVENTLOGID) > before.Field(Of Integer)(Fields.EVENTLOGID))
                ' The status name is the failure text, so a failed run reports which status it
                ' reached.
                Assert.True(run.Field(Of Integer?)(Fields.FILTEREVENTSTATUSID) = EventStatus.Completed, run.Field(Of String)(Fields.COMPOSITEEVENTSTATUSNAME))
                Assert.Equal("Immediate", run.Field(Of String)(Fields.EVENTTYPENAME))
                ' A second poll finds nothing to run, which shows the first poll used up the
                ' request.
                Assert.Equal(0, service.Poll())
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AScheduledRunAfterAnImmediateOneIsLoggedWithNoUser()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                Dim queued = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing)
                Assert.True(queued.Success, queued.ExtendedErrorMessage)
                ' The immediate run comes first, so the scheduled run that follows is the one
                ' whose user is checked.
                Assert.True(New JobManagerService.JobManagerService("Job Manager Service").Poll() >= 1)

                ' The Login Session Overnight schedule (ScheduleID 3) runs it as the service does.
                Dim result = Common.Jobs.JobManager.Execute(jobID:=1616, scheduleID:=3, schedulerID:=1, scheduleDateTime:=Date.Now,
                    schedulerName:="Job Manager Service", scheduleName:="Login Session Overnight")
                ' The arguments match the schedule's own run, and NotesText explains a failure.
                Assert.True(result.IsSuccess, result.NotesText)

                Dim run As DataRow = LastRun()
                Assert.Equal("Schedule", run.Field(Of String)(Fields.EVENTTYPENAME))
                ' A scheduled run carries no user, even straight after a run the admin asked for.
                ' USERNAME must not be carried over from that request.
                Assert.Null(run.Field(Of String)(Fields.USERNAME))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AQueuedRequestIsListedUntilItsRunTakesItsPlace()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                Assert.True(RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing).Success)
                ' Before any poll, the request itself is listed in the event log as Queued, under
                ' the user who asked for it.
                Assert.Equal("Queued", LastRun().Field(Of String)(Fields.COMPOSITEEVENTSTATUSNAME))
                Assert.Equal("admin", LastRun().Field(Of String)(Fields.USERNAME))

                Assert.True(New JobManagerService.JobManagerService("Job Manager Service").Poll() >= 1)
                ' After the poll, the latest row for the job is the completed run.
                Assert.Equal("Completed", LastRun().Field(Of String)(Fields.COMPOSITEEVENTSTATUSNAME))
                ' No Queued row for job 1616 remains anywhere in the list, so the run replaces the
                ' request row rather than sitting beside it.
                Assert.DoesNotContain(RENNONOR.DataLayer.EventLog_List.Get().Data.AsEnumerable(), Function(r) r.Field(Of Integer?)(Fields.JOBID) = 1616 AndAlso r.Field(Of Integer?)(Fields.FILTEREVENTSTATUSID) = EventStatus.Queued)
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AScheduledRunAfterARequestCancelledFromTheEventLogIsLoggedWithNoUser()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                Assert.True(RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing).Success)
                ' Its run left in progress, then the Event Log's Cancel.
                Assert.True(RENNONOR.DataLayer.EventLog.Save(1616, EventType.Immediate, EventStatus.InProgress).Success)
                ' The reset performs the Cancel and has to succeed while that run is still open.
                Assert.True(RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616).Success)

                Dim result = Common.Jobs.JobManager.Execute(jobID:=1616, scheduleID:=3, schedulerID:=1, scheduleDateTime:=Date.Now,
                    schedulerName:="Job Manager Service", scheduleName:="Login Session Overnight")
                Assert.True(result.IsSuccess, result.NotesText)
                ' The scheduled run must still be logged with no user, not under the admin who
                ' made the cancelled request.
                Assert.Null(LastRun().Field(Of String)(Fields.USERNAME))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AJobAskedForTwiceBeforeItRunsIsQueuedOnce()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                Dim first = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing)
                Assert.True(first.Success, first.ExtendedErrorMessage)
                ' A second request made before any run still succeeds, but InformationString only
                ' reports that the job is already queued.
                Dim second = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing)
                Assert.True(second.Success, second.ExtendedErrorMessage)
                Assert.Contains("has been queued", second.InformationString)

                Dim job = RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, 1616, Nothing)
                Assert.True(job.Success, job.ExtendedErrorMessage)
                ' Single fails unless exactly one row comes back for job 1616, and that row's
                ' ISIMMEDIATE flag must be set.
                Assert.True(job.Data.AsEnumerable().Single().Field(Of Boolean)(Common.DAL.Silos.DBScheduleJob.Fields.ISIMMEDIATE))
            Finally
                ' Resetting again leaves no pending request for a later poll or test to pick up.
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AJobAskedForWhileItRunsStaysQueuedWhenTheRunEndsAndARunNotAskedForAgainClearsTheRequest()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                ' Reads ISIMMEDIATE, the flag marking a pending request, from the single row for
                ' job 1616.
                Dim isQueued = Function() RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, 1616, Nothing).Data.AsEnumerable().Single().Field(Of Boolean)(Common.DAL.Silos.DBScheduleJob.Fields.ISIMMEDIATE)
                ' A run as the service starts one: asked for, its event logged in progress, then completed.
                Dim runAskedForAgain = Function(again As Boolean)
                                           ' Each pass asks for the run before logging its start,
                                           ' in the same order the service follows.
                                           Assert.True(RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing).Success)
                                           ' The save's ReturnValue is the new event's ID, which
                                           ' the completion call needs.
                                           Dim started = RENNONOR.DataLayer.EventLog.Save(1616, EventType.Immediate, EventStatus.InProgress)
                                           Assert.True(started.Success, started.ExtendedErrorMessage)
                                           ' When again is True, a second request arrives while
                                           ' the run is in progress.
                                           If again Then Assert.True(RENNONOR.DataLayer.DBSchedule_Immediate.Execute(278, Nothing).Success)
                                           ' Completion is where the flag is decided: it stays set
                                           ' if a request came in during the run and is cleared
                                           ' otherwise.
                                           Assert.True(RENNONOR.DataLayer.EventLog_Complete.Execute(CInt(started.ReturnValue), EventStatus.Completed, Nothing, Nothing).Success)
                                           Return isQueued()
                                       End Function
                ' The order matters. This pass leaves the flag set, and the next pass, which asks
                ' only once, must clear it.
                Assert.True(runAskedForAgain(True))
                Assert.False(runAskedForAgain(False))
            Finally
                RENNONOR.DataLayer.DBScheduleJob_Reset.Execute(1616)
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first event-log row for job 1616 in the order EventLog_List gives them, or
        ''' Nothing if the job has no events. The list call itself must succeed.
        ''' </summary>
        Private Shared Function LastRun() As DataRow
            Dim eventLog = RENNONOR.DataLayer.EventLog_List.Get()
            Assert.True(eventLog.Success, eventLog.ExtendedErrorMessage)
            Return eventLog.Data.AsEnumerable().FirstOrDefault(Function(r) r.Field(Of Integer?)(Fields.JOBID) = 1616)
        End Function

    End Class

End Namespace
