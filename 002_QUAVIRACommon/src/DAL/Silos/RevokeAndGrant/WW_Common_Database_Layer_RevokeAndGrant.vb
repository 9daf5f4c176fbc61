' Runs one parameterless permissions procedure as a process call and gathers the server's
' informational messages into the result. Execute opens a connection and subscribes
' Proc_InfoMessage to the connection's InfoMessage event for the duration of the call. It then
' runs the procedure and, whatever the outcome, attaches the collected text and calls the
' cache-expiry hook. Errors are recorded through Finalise instead of being thrown, and the
' hide-hourglass callback runs on every exit.
Imports System.Text
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.RevokeAndGrant
Public Class API

#Region " Global Variables "
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Properties "
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "RevokeAndGrant"

    ''' <summary>
    ''' Does cache id exist in CacheItemList
    ''' </summary>
    ''' <param name="id">MasterDetailID (Long)</param>
    ''' <value>Boolean</value>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Collects message text for the current Execute call; it is replaced by a new builder at the
    ''' start of each call, and Proc_InfoMessage appends to it.
    ''' </summary>
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Constructor (With args)
    ''' </summary>
    ''' <param name="appDbCredentials">AppCredentials object</param>
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Executes the script.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Execute() As Framework.ProcResult

#Region " Define variables "

        Dim result As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

#End Region

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            result = New Framework.ProcResult With {
                                                                .ProcName = "usp_Permissions_ProcessRevokeAndGrant",
                                                                .RootName = "RevokeAndGrant",
                                                                .Parameters = parameters,
                                                                .ProcType = Constants.Enums.ProcType.PROCESS
                                                                }

#Region " Alter database  "
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim SQLCommand As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                _infoMessage = New System.Text.StringBuilder
                ' A failed open throws, so the general catch records conn.ConnectionError in the
                ' result.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If
                SQLCommand.Connection = conn.Conn
                SQLCommand.CommandType = CommandType.StoredProcedure
                SQLCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessRevokeAndGrant)
                SQLCommand.CommandText = result.ProcName
                SQLCommand.Parameters.AddRange(parameters.ToArray)
                ' The handler is attached after the command has its connection, so messages
                ' printed by the procedure during ExecuteNonQuery reach Proc_InfoMessage.
                AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                SQLCommand.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Set in Finally, so messages gathered before a failure still travel with the
                ' result; after a failed open this is an empty builder.
                result.Information = _infoMessage
                ' Connection stays Nothing when the open fails before it is assigned, so the
                ' handler is removed only when it was added.
                If SQLCommand.Connection IsNot Nothing Then
                    RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
#End Region

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Appends each message on its own line, in the order the server sends them.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

Public Class CacheExpiry

    ''' <summary>
    ''' The body is empty, so the call from Execute changes no state.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

End Class
End Namespace
