' Runs a parameterless stored procedure and returns a ProcResult, reporting connection and SQL
' failures inside the result rather than throwing them. Execute opens a Connection from the stored
' credentials. While the procedure runs, Proc_InfoMessage appends server messages to the shared
' _infoMessage builder, which is then handed to the result. Cache expiry, handler removal and
' connection close sit in a Finally block, so they run on success and failure alike.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Text

Namespace DAL.Silos.SQLRoleMember_AddAll
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

Friend Property CacheName As String = "SQLRoleMember_AddAll"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
        ' Scans the whole list; False on an empty list, True if any item has the ID.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
    End Property


Public Function Execute() As ProcResult

    ' One empty list serves both the result and the command, so the result records exactly what
    ' was sent.
    Dim parameters As New List(Of SqlParameter)

    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now

    Try

        Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessSQLRoleMember_AddAll",
                                        .RootName = "SQLRoleMember_AddAll",
                                        .Parameters = parameters,
                                        .ProcType = Constants.Enums.ProcType.PROCESS}


        RENNONOR.ShowDALHourGlass?.Invoke()


        Dim conn As New Connection

        Dim cmd As New SqlCommand

        ' Taken before connecting, so the time given to Finalise includes opening the connection.
        Dim startTicks As Long = Date.Now.Ticks

        Try

            ' Reset before the connection opens, so this run collects only its own
            ' messages.
            _infoMessage = New StringBuilder
            ' A failed open is thrown here and caught by the general Catch, so it comes back as a
            ' failed result.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(conn.ConnectionError)
            End If

            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessSQLRoleMember_AddAll)
            cmd.CommandText = result.ProcName
            cmd.Parameters.AddRange(parameters.ToArray)
            AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
            cmd.ExecuteNonQuery()

            result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
            ' Caught ahead of the general Exception because SqlException derives from it.
            result.Finalise(webUserName, startTicks, sqlException:=ex)
        Catch ex As Exception
            result.Finalise(webUserName, startTicks, exception:=ex)
        Finally

            result.Information = _infoMessage
            ' Stays Nothing if OpenConn failed, since the connection is only assigned after a
            ' successful open.
            If cmd.Connection IsNot Nothing Then
                RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
            End If

            CacheExpiry.ExpireProcessRelatedCache()

            If conn IsNot Nothing Then
                conn.CloseConn()
            End If
            conn.Dispose()

        End Try

        Return result

    Finally
        RENNONOR.HideDALHourGlass?.Invoke()
    End Try

End Function


Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
End Sub


End Class
End Namespace
