' Runs one stored procedure with no parameters on a new connection, collects any server info
' messages as text, and returns a ProcResult that records the timing and any error. Execute shows
' the busy indicator first and hides it in its outer Finally, so the indicator is hidden even if
' setup throws. After the call, whether it worked or not, Execute removes the message handler,
' clears the process-related caches through CacheExpiry, and closes the connection.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_SetIsDeploymentInProgress
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A new builder is made at the start of each Execute, so Proc_InfoMessage adds only the
    ''' messages from the current call, and result.Information is set from that builder.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_SetIsDeploymentInProgress"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      Me._appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute() As ProcResult

      Dim parameters As New List(Of SqlClient.SqlParameter)

      ' This stays Nothing on every call, so Finalise never receives a web user name.
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        Dim result As New ProcResult With {
          .ProcName = "usp_System_ProcessConfig_SetIsDeploymentInProgress",
          .RootName = "Config_SetIsDeploymentInProgress",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlClient.SqlCommand

        ' The start time is taken before the connection is opened, so the time passed to Finalise
        ' includes connecting.
        Dim startTicks As Long = DateTime.Now.Ticks

        Try

          _infoMessage = New Text.StringBuilder
          ' A failed open becomes an exception that carries conn.ConnectionError, and the general
          ' Catch passes it to Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_SetIsDeploymentInProgress)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlClient.SqlException

          ' SqlException is caught first because it is also an Exception; the two Finalise calls
          ' pass the exception in different argument positions.
          result.Finalise(webUserName, startTicks, , , ex)

        Catch ex As Exception

          result.Finalise(webUserName, startTicks, , ex)

        Finally

          result.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' The caches are cleared even when the procedure failed.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then conn.CloseConn()

          conn.Dispose()

        End Try

        Return result

      Finally

        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class
End Namespace
