' Runs a parameterless maintenance stored procedure and reports its outcome as a ProcResult
' instead of throwing. Execute opens a new connection from the credentials given to the
' constructor, attaches a handler that gathers the server's info messages into a shared builder,
' runs the procedure, and hands any exception to Finalise. Its Finally block attaches the gathered
' messages to the result, detaches the handler, calls the cache expiry hook and closes the
' connection before the result is returned. The class also keeps a blocking collection of cache
' items that the CacheExists indexer searches, though Execute itself never reads or fills it.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Silos.RefreshViews

Namespace DAL.Silos.RefreshViews

  Public Class API

#Region " - Cache Repository - "
    ''' <summary>
    ''' Default indexer, so an instance can be queried as api(id); every call scans the whole
    ''' collection.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count) > 0
      End Get
    End Property
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String
#End Region

#Region " - Construction - "
    ''' <summary>
    ''' Set once in the constructor and read on every Execute to open a fresh connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New Concurrent.BlockingCollection(Of Framework.CacheItem)
      CacheName = "RefreshViews"
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' Errors raised inside the inner Try are recorded on the result rather than thrown; the
    ''' hourglass is hidden on every exit path.
    ''' </summary>
    Public Function Execute() As Framework.ProcResult
      'setup the process
      Dim result As Framework.ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing

      ' Stamped before any work, so a failed call still counts as activity.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        'load procResult
        result = New Framework.ProcResult With
               {
                .ProcName = "usp_Admin_ProcessRefreshViews",
                .RootName = "RefreshViews",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
               }

        RENNONOR.ShowDALHourGlass?.Invoke()
        'procedure can run
        Dim conn As New Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        ' Taken before the connection opens, so the start time handed to Finalise includes the
        ' time spent connecting.
        Dim startTicks As Int64 = Date.Now.Ticks

        Try
          ' A new builder on each call keeps messages from an earlier run out of this result; if
          ' opening fails it stays empty and is still attached in Finally.
          _infoMessage = New System.Text.StringBuilder
          ' A false return becomes a general exception carrying the connection error text, which
          ' the second Catch records.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessRefreshViews)
          cmd.CommandText = result.ProcName

          ' The list is empty, so nothing is added; the same list is also stored on
          ' result.Parameters.
          cmd.Parameters.AddRange(parameters.ToArray)

          'handle the process info message
          ' The handler must be attached before execution; each server message raised during the
          ' call is appended to _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          'execute the proc
          cmd.ExecuteNonQuery()

          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          'enclose execution meta test
          result.Information = _infoMessage
          ' Connection is assigned only after a successful open, so when opening fails it is
          ' Nothing and there is no handler to remove.
          If Not cmd.Connection Is Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          'expire cache (donot reload, lazy)
          CacheExpiry.ExpireProcessRelatedCache()

          'tidy connections
          If Not conn Is Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        ' Runs after the inner Finally, so Information has been attached and the connection
        ' closed.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

#Region " - Info - "
    Private _infoMessage As Text.StringBuilder
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

  End Class

  Public Class CacheExpiry

    ''' <summary>
    ''' Called from Execute's Finally block whether the procedure succeeded or failed.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

  End Class

End Namespace
