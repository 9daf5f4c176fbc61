Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Structures

Namespace Jobs

  ''' <summary>
  ''' What every job shares: the run it belongs to, the database it works on, its notes, and the
  ''' ways to end it. Execute returns JobCompletionResult when every step went through, or one of
  ''' Result(...)/Failure(...) at the first step that failed, which aborts the run.
  ''' </summary>
  Public MustInherit Class BaseJob

    Protected _jobExecution As JobExecution
    Protected _toAppDbService As AppDBService
    Protected _fromAppDBCredentials As AppDBCredentials
    Protected _toAppDBCredentials As AppDBCredentials

    Private ReadOnly _jobExecutionResult As New JobExecutionResult
    Private _eventLogID As Integer?

    ''' <summary>
    ''' The job works on the database its row names (TODATABASENAME, on the current server and
    ''' login), or on the current one when it names none; FROMDATABASENAME and FROMSERVERSHORTNAME
    ''' name the source of a copy.
    ''' </summary>
    Public Sub New(jobExecution As JobExecution)
      _jobExecution = jobExecution

      Dim current As AppDBCredentials = RENNONOR.DataLayer.DBConnection.AppDbCredentials
      Dim row As DataRow = jobExecution.DBScheduleJobDataRow
      Dim toDatabaseName As String = row?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.TODATABASENAME)
      Dim fromDatabaseName As String = row?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMDATABASENAME)
      Dim fromServerShortName As String = row?.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMSERVERSHORTNAME)

      If toDatabaseName Is Nothing OrElse String.Equals(toDatabaseName, current.Database, StringComparison.OrdinalIgnoreCase) Then
        _toAppDbService = RENNONOR.DataLayer
      Else
        _toAppDbService = New AppDBService()
        _toAppDbService.OpenConn(current.Server, toDatabaseName, current.UserName, current.Password)
      End If
      _toAppDBCredentials = _toAppDbService.DBConnection.AppDbCredentials

      If fromDatabaseName IsNot Nothing Then
        Dim fromServer As String = current.Server
        ' A short name replaces the first part of the current server's name, e.g. "abc" on
        ' "xyz.database.windows.net" gives "abc.database.windows.net".
        If fromServerShortName IsNot Nothing Then
          Dim dot As Integer = fromServer.IndexOf("."c)
          fromServer = fromServerShortName & If(dot < 0, "", fromServer.Substring(dot))
        End If
        _fromAppDBCredentials = New AppDBCredentials With {.APPNAMESPACE = current.APPNAMESPACE, .Server = fromServer, .ServerShortName = If(fromServerShortName, current.ServerShortName),
          .Database = fromDatabaseName, .UserName = current.UserName, .Password = current.Password, .IsAzure = current.IsAzure}
      End If
    End Sub

    Public MustOverride Function Execute() As JobExecutionResult

    ''' <summary>
    ''' Runs after Execute whatever happened in it, to let go of what the job holds open.
    ''' </summary>
    Friend Overridable Sub Finalise()
    End Sub

    ''' <summary>
    ''' Runs the job and returns its own result: an exception aborts the run like a failed step,
    ''' and a run that went through ends Completed, CompletedWithWarnings or CompletedWithErrors by
    ''' what it noted.
    ''' </summary>
    Public Function TryExecute(eventLogID As Integer?) As JobExecutionResult
      _eventLogID = eventLogID
      Dim result As JobExecutionResult
      Try
        result = Execute()
      Catch ex As Exception
        result = Failure($"An error occurred while executing the Job:{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
      Finally
        Try
          Finalise()
        Catch ex As Exception
          AddError($"An error occurred while finalising the Job: {ex.Message}")
        End Try
      End Try

      If result.Result = DAL.Constants.Enums.EventStatus.InProgress Then
        If result.ErrorCount > 0 Then
          result.Result = DAL.Constants.Enums.EventStatus.CompletedWithErrors
        ElseIf result.WarningCount > 0 Then
          result.Result = DAL.Constants.Enums.EventStatus.CompletedWithWarnings
        Else
          result.Result = DAL.Constants.Enums.EventStatus.Completed
        End If
      End If
      Return result
    End Function

    ''' <summary>
    ''' Lets go of the database the job worked on, and of the data cached while it ran.
    ''' </summary>
    Public Sub ClearAppDbService()
      If _toAppDbService IsNot Nothing AndAlso _toAppDbService IsNot RENNONOR.DataLayer Then _toAppDbService.CloseConn()
      _toAppDbService = Nothing
      RENNONOR.DataLayer.ExpireAllCache()
    End Sub

    Public ReadOnly Property CustomJobName As String
      Get
        Return _jobExecution.JobName
      End Get
    End Property

    ''' <summary>
    ''' The result of a run whose steps all went through.
    ''' </summary>
    Protected ReadOnly Property JobCompletionResult As JobExecutionResult
      Get
        Return _jobExecutionResult
      End Get
    End Property

#Region " Results "

    Default Protected ReadOnly Property Result(jobHelperResult As JobHelperResult) As JobExecutionResult
      Get
        Return Failure(jobHelperResult, Nothing)
      End Get
    End Property

    Default Protected ReadOnly Property Result(procResult As ProcResult) As JobExecutionResult
      Get
        Return Failure(procResult, Nothing)
      End Get
    End Property

    Default Protected ReadOnly Property Result(cacheItem As CacheItem, isSingleRowDataError As Boolean, isEmptyDataError As Boolean) As JobExecutionResult
      Get
        Return Failure(cacheItem, isSingleRowDataError, isEmptyDataError, Nothing)
      End Get
    End Property

    Default Protected ReadOnly Property Result(errorMessage As String) As JobExecutionResult
      Get
        Return Failure(errorMessage, Nothing)
      End Get
    End Property

    ''' <summary>
    ''' Aborts the run with errorMessage, after customErrorPrefix and a blank line when one is given.
    ''' </summary>
    Protected Function Failure(errorMessage As String, customErrorPrefix As String) As JobExecutionResult
      _jobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
      _jobExecutionResult.JobErrorMessage = If(customErrorPrefix Is Nothing, errorMessage, $"{customErrorPrefix}:{vbCrLf}{vbCrLf}{errorMessage}")
      SaveNotes()
      Return _jobExecutionResult
    End Function

    Protected Function Failure(jobHelperResult As JobHelperResult, customErrorPrefix As String) As JobExecutionResult
      Return Failure(jobHelperResult.CriticalErrorMessage, customErrorPrefix)
    End Function

    Protected Function Failure(procResult As ProcResult, customErrorPrefix As String) As JobExecutionResult
      Return Failure(procResult.ExtendedErrorMessage, customErrorPrefix)
    End Function

    Protected Function Failure(cacheItem As CacheItem, isSingleRowDataError As Boolean, isEmptyDataError As Boolean, customErrorPrefix As String) As JobExecutionResult
      Return Failure(New JobHelperResult(cacheItem, isSingleRowDataError, isEmptyDataError).CriticalErrorMessage, customErrorPrefix)
    End Function

#End Region

#Region " Notes "

    Protected Sub AddInfo(message As String)
      AddInfo(message, False, False)
    End Sub

    Protected Sub AddInfo(message As String, isSaveNotes As Boolean)
      AddInfo(message, isSaveNotes, False)
    End Sub

    ''' <summary>
    ''' Adds a line to the run's notes; isTimeStamp ends it with the time, and isSaveNotes writes
    ''' the notes so far to the EventLog record, so a long run shows its progress.
    ''' </summary>
    Protected Sub AddInfo(message As String, isSaveNotes As Boolean, isTimeStamp As Boolean)
      If isTimeStamp AndAlso Not String.IsNullOrEmpty(message) Then message = $"{message} @{DateTime.Now:HH:mm:ss}"
      _jobExecutionResult.Notes.AppendLine(message)
      If isSaveNotes Then SaveNotes()
    End Sub

    ''' <summary>
    ''' An error that does not stop the run; the run ends CompletedWithErrors.
    ''' </summary>
    Protected Sub AddError(message As String)
      _jobExecutionResult.ErrorCount += 1
      _jobExecutionResult.Notes.AppendLine($"ERROR: {message}")
      SaveNotes()
    End Sub

    ''' <summary>
    ''' A warning; the run ends CompletedWithWarnings unless it has errors.
    ''' </summary>
    Protected Sub AddWarning(message As String)
      _jobExecutionResult.WarningCount += 1
      _jobExecutionResult.Notes.AppendLine($"WARNING: {message}")
      SaveNotes()
    End Sub

    ''' <summary>
    ''' Progress only: a run without an EventLog record, or a failed write, carries on.
    ''' </summary>
    Private Sub SaveNotes()
      If _eventLogID.HasValue Then RENNONOR.DataLayer.EventLog_Notes.Save(_eventLogID, _jobExecutionResult.NotesText)
    End Sub

#End Region

    ''' <summary>
    ''' A named value of the run's JSON parameter text; see JobExecution.GetParameter.
    ''' </summary>
    Protected Function GetParameter(Of T)(name As String) As T
      Return _jobExecution.GetParameter(Of T)(name)
    End Function

  End Class

End Namespace
