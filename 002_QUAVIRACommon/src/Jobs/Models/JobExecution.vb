Imports Newtonsoft.Json.Linq
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Jobs.Models

  ''' <summary>
  ''' One run of a DBScheduleJob: how it was started, its EventLog record, and its result. The
  ''' JobExecutionResult is never Nothing, so a check that fails before any job exists can still
  ''' record its error on it.
  ''' </summary>
  Public Class JobExecution

    Private _parameters As JObject

    Public Property JobExecutionResult As New JobExecutionResult

    Public ReadOnly Property JobID As Integer?
    Public ReadOnly Property JobDefID As Integer?
    Public ReadOnly Property EventType As DAL.Constants.Enums.EventType?
    Public ReadOnly Property ScheduleID As Integer?
    Public ReadOnly Property SchedulerID As Integer?
    Public ReadOnly Property ScheduleDateTime As Date?
    Public ReadOnly Property SchedulerName As String
    Public ReadOnly Property ScheduleName As String
    Public ReadOnly Property DBScheduleJobDataRow As DataRow
    Public ReadOnly Property EventLogID As Integer?

    ''' <summary>
    ''' A run started by its schedule, or queued with {"IsTimeBasedSchedule":true} to run as if it
    ''' were: such a run ignores the other parameters.
    ''' </summary>
    Public ReadOnly Property IsSchedule As Boolean
      Get
        Return (EventType.HasValue AndAlso EventType.Value = DAL.Constants.Enums.EventType.Schedule) OrElse GetParameter(Of Boolean)("IsTimeBasedSchedule")
      End Get
    End Property

    Public ReadOnly Property ParameterText As String
      Get
        Return DBScheduleJobDataRow?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.PARAMETERTEXT)
      End Get
    End Property

    Public ReadOnly Property JobName As String
      Get
        Return If(DBScheduleJobDataRow?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.JOBDISPLAYNAME), DBScheduleJobDataRow?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.JOBNAME))
      End Get
    End Property

    ''' <summary>
    ''' Before the job record is known: only what the caller asked for.
    ''' </summary>
    Public Sub New(jobID As Integer?, jobDefID As Integer?)
      _JobID = jobID
      _JobDefID = jobDefID
    End Sub

    Public Sub New(eventType As DAL.Constants.Enums.EventType, scheduleID As Integer?, dbScheduleJobDataRow As DataRow, scheduleDateTime As Date?, schedulerName As String, scheduleName As String, schedulerID As Integer?)
      _EventType = eventType
      _ScheduleID = scheduleID
      _DBScheduleJobDataRow = dbScheduleJobDataRow
      _ScheduleDateTime = scheduleDateTime
      _SchedulerName = schedulerName
      _ScheduleName = scheduleName
      _SchedulerID = schedulerID
      _JobID = dbScheduleJobDataRow.Field(Of Integer?)(DAL.Silos.DBScheduleJob.Fields.JOBID)
    End Sub

    ''' <summary>
    ''' A named value of the JSON parameter text, e.g. {"ProductID":12,"IsOvernight":true}. A
    ''' missing name, a null value or no parameter text give the type's default (Nothing for a
    ''' nullable). Names match regardless of case.
    ''' </summary>
    Public Function GetParameter(Of T)(name As String) As T
      If _parameters Is Nothing Then
        If String.IsNullOrWhiteSpace(ParameterText) Then Return Nothing
        _parameters = JObject.Parse(ParameterText)
      End If
      Dim token As JToken = _parameters.GetValue(name, StringComparison.OrdinalIgnoreCase)
      If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
      Return token.ToObject(Of T)()
    End Function

    ''' <summary>
    ''' Writes the EventLog record of this run (status In Progress) and keeps its ID. On failure
    ''' the reason is left in JobExecutionResult.JobErrorMessage.
    ''' </summary>
    Public Function SaveEventLog() As Boolean
      Dim procResult As ProcResult = RENNONOR.DataLayer.EventLog.Save(JobID, CType(EventType, Integer?), CInt(DAL.Constants.Enums.EventStatus.InProgress), ScheduleID, SchedulerID, ScheduleDateTime, SchedulerName, ScheduleName,
        DBScheduleJobDataRow.Field(Of Integer?)(DAL.Silos.DBScheduleJob.Fields.REQUESTEDBYUID), ParameterText, Nothing)
      If Not procResult.Success Then
        JobExecutionResult.JobErrorMessage = procResult.ExtendedErrorMessage
        Return False
      End If
      _EventLogID = procResult.ReturnValue
      JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.InProgress
      Return True
    End Function

    ''' <summary>
    ''' Closes the EventLog record with the run's status, notes and error message, and emails the alert address
    ''' (through the given Email Remote Server) when the run aborted or ended with errors.
    ''' </summary>
    Public Sub CompleteJob(remoteServerCacheItem As CacheItem, customJobName As String)
      Dim result As JobExecutionResult = JobExecutionResult
      If result.Result = DAL.Constants.Enums.EventStatus.InProgress Then result.Result = DAL.Constants.Enums.EventStatus.Completed

      If EventLogID.HasValue Then
        Dim procResult As ProcResult = RENNONOR.DataLayer.EventLog_Complete.Execute(EventLogID, CInt(result.Result), result.NotesText, result.JobErrorMessage)
        If Not procResult.Success Then
          result.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
          result.JobErrorMessage = If(result.JobErrorMessage Is Nothing, "", result.JobErrorMessage & vbCrLf & vbCrLf) & procResult.ExtendedErrorMessage
        End If
      End If

      If result.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError OrElse result.Result = DAL.Constants.Enums.EventStatus.CompletedWithErrors Then
        SendAlertEmail(remoteServerCacheItem, If(customJobName, If(JobName, $"JobID = {If(JobID, JobDefID)}")))
      End If
    End Sub

    Private Sub SendAlertEmail(remoteServerCacheItem As CacheItem, jobName As String)
      If remoteServerCacheItem Is Nothing OrElse Not remoteServerCacheItem.Success OrElse Not remoteServerCacheItem.IsSingleRow Then Return
      Dim alertEmailAddress As String = RENNONOR.AlertEmailAddress
      If String.IsNullOrEmpty(alertEmailAddress) Then Return

      Dim status As String = If(JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.CompletedWithErrors, "completed with errors", "failed")
      Dim email As New EmailHelper(Nothing, remoteServerCacheItem) With {
        .Subject = $"{RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database}: {jobName} {status}",
        .Body = Net.WebUtility.HtmlEncode(JobExecutionResult.NotesText).Replace(vbCrLf, "<br/>").Replace(vbLf, "<br/>")
      }
      email.AddRecipient(alertEmailAddress, Nothing)
      ' The outcome is not the job's: a failed alert leaves the job's own result as it is.
      email.Send(True, Nothing, 2)
    End Sub

  End Class

End Namespace
