Imports BlackOutTime = QUAVIRA.Common.DAL.Silos.DBScheduleJob_IsBlackOutTime
Imports DBScheduler = QUAVIRA.Common.DAL.Silos.DBScheduler
Imports TaskList = QUAVIRA.Common.DAL.Silos.DBScheduleJob_TaskList

''' <summary>
''' One scheduler of the open data layer (RENNONOR.DataLayer): each poll reads what its task list
''' says is due (jobs flagged IsImmediate, and schedules whose time has come) and runs each job
''' through JobManager.Execute by its JobID, as JobManager expects of a Schedule Manager. A job in
''' its black-out time is not run: a queued run waits for a later poll, a schedule for its next time.
''' </summary>
Public Class JobManagerService

    Public ReadOnly Property SchedulerID As Integer
    Public ReadOnly Property SchedulerName As String

    ''' <summary>
    ''' The scheduler by name, or by ID when a number is given. Throws InvalidOperationException
    ''' when it cannot be read or found.
    ''' </summary>
    Public Sub New(scheduler As String)
        Dim id As Integer
        Dim isID As Boolean = Integer.TryParse(scheduler, id)
        Dim schedulers = RENNONOR.DataLayer.DBScheduler.Get(If(isID, Nothing, scheduler))
        If Not schedulers.Success Then Throw New InvalidOperationException(schedulers.ExtendedErrorMessage)
        Dim row As DataRow = schedulers.Data.AsEnumerable().FirstOrDefault(Function(r) Not isID OrElse r.Field(Of Integer?)(DBScheduler.Fields.SCHEDULERID) = id)
        If row Is Nothing Then Throw New InvalidOperationException($"The scheduler '{scheduler}' could not be found")
        _SchedulerID = row.Field(Of Integer)(DBScheduler.Fields.SCHEDULERID)
        _SchedulerName = row.Field(Of String)(DBScheduler.Fields.SCHEDULERNAME)
    End Sub

    ''' <summary>
    ''' Runs every task now due, one after another, until isStopping says to stop; returns how many
    ''' jobs ran.
    ''' </summary>
    Public Function Poll(Optional isStopping As Func(Of Boolean) = Nothing) As Integer
        Dim tasks = RENNONOR.DataLayer.DBScheduleJob_TaskList.Get(SchedulerID)
        If Not tasks.Success Then
            Log($"The task list could not be read: {tasks.ExtendedErrorMessage}")
            Return 0
        End If

        Dim ran As Integer = 0
        For Each task As DataRow In tasks.Data.Rows
            If isStopping IsNot Nothing AndAlso isStopping() Then Exit For
            Dim jobID As Integer? = task.Field(Of Integer?)(TaskList.Fields.JOBID)
            Dim jobName As String = $"{task.Field(Of String)(TaskList.Fields.JOBDISPLAYNAME)} (JobID {jobID}, {If(task.Field(Of Boolean)(TaskList.Fields.ISIMMEDIATE), "immediate", $"schedule '{task.Field(Of String)(TaskList.Fields.SCHEDULENAME)}'")})"

            Dim blackOut = RENNONOR.DataLayer.DBScheduleJob_IsBlackOutTime.Get(jobID)
            If Not blackOut.Success Then
                Log($"{jobName}: {blackOut.ExtendedErrorMessage}")
                Continue For
            ElseIf blackOut.IsSingleRow AndAlso blackOut.Data.Rows(0).Field(Of Boolean)(BlackOutTime.Fields.ISBLACKOUTTIME) Then
                Log($"{jobName}: in its black-out time, not run")
                Continue For
            End If

            Log($"{jobName}: started")
            Dim result = JobManager.Execute(jobID:=jobID, scheduleID:=task.Field(Of Integer?)(TaskList.Fields.SCHEDULEID), schedulerID:=SchedulerID,
                scheduleDateTime:=task.Field(Of Date?)(TaskList.Fields.SCHEDULEDATETIME), schedulerName:=SchedulerName,
                scheduleName:=task.Field(Of String)(TaskList.Fields.SCHEDULENAME))
            ran += 1
            Log($"{jobName}: {result.Result}{If(result.IsSuccess, "", $"{vbCrLf}{result.NotesText}")}")
        Next
        Return ran
    End Function

    Public Shared Sub Log(message As String)
        Console.WriteLine($"{Date.Now:yyyy-MM-dd HH:mm:ss} {message}")
    End Sub

End Class
