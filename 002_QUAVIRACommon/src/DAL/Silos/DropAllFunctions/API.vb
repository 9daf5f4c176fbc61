' Runs the stored procedure usp_Admin_ProcessDropAllFunctions with no parameters, over a
' connection opened from the credentials given at construction, and returns a ProcResult. Server
' info messages raised during the run are gathered into a StringBuilder by a handler attached just
' before execution and detached afterwards. SQL and other failures are caught and recorded through
' Finalise rather than thrown, so callers must check the result. The RENNONOR busy indicator is
' shown before the work and hidden in an outer Finally.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DropAllFunctions
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced at the start of each Execute run and appended to by Proc_InfoMessage; the returned
    ''' result keeps a reference to it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "DropAllFunctions"

    Public Sub New(appDbCredentials As AppDBCredentials)
      MyBase.New
      _appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Function Execute() As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        Dim result As New ProcResult With {.ProcName = "usp_Admin_ProcessDropAllFunctions", .RootName = "DropAllFunctions",
          .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As New SqlCommand
        ' Taken before the connection opens, so the ticks given to Finalise cover connecting as
        ' well as execution.
        Dim startTicks = DateTime.Now.Ticks
        Try
          ' A fresh buffer per call keeps messages from an earlier run out of this result.
          _infoMessage = New Text.StringBuilder
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If
          cmd.Connection = conn.Conn
          cmd.CommandType = System.Data.CommandType.StoredProcedure
          ' The timeout is looked up per procedure from the data layer rather than fixed here.
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessDropAllFunctions)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)
          ' The handler is attached before ExecuteNonQuery so that server messages raised by the
          ' procedure are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          'Check for success
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlException
          ' Finalise takes a general exception in its fourth argument and an SqlException in its
          ' fifth; both Nothing marks success.
          result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' Set in Finally so messages gathered before a failure still reach the caller.
          result.Information = _infoMessage
          ' The guard covers a failed OpenConn, where cmd.Connection was never set and no handler
          ' was attached.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class

  Public Class CacheExpiry
    ''' <summary>
    ''' Called from Execute's Finally after every run, success or failure; its body is empty, so no
    ''' cache lists are cleared.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      'DropAllFunctions does not need any process related cache to be expired
    End Sub
  End Class
End Namespace
