' Runs one process-type stored procedure with a single password argument, collects any server info
' messages, and returns the outcome as a ProcResult. Failures while executing are recorded through
' Finalise, not thrown. In every outcome the Finally block attaches the messages, detaches the
' handler, clears related caches through CacheExpiry and closes the connection. The hide-hourglass
' call sits in the outer Finally, so it runs even if building the parameter throws. This class
' never adds anything to CacheItemList.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_SqlLoginAgentPassword
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_SqlLoginAgentPassword"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Any()
        End Get
    End Property

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

    Public Function Execute(Optional UserPassword As String = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Const webUserName As String = Nothing
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameters.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))

            Dim result As New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_SqlLoginAgentPassword",
                .RootName = "DBUser_SqlLoginAgentPassword",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                ' Created before opening the connection, so the Finally block has a buffer to
                ' attach even when the connection fails.
                _infoMessage = New Text.StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_SqlLoginAgentPassword)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                ' The handler is attached to the connection, not the command, so it must be
                ' removed in Finally; PRINT output and low-severity RAISERROR messages arrive here
                ' rather than as exceptions.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                ' cmd.Connection is still Nothing when OpenConn failed, so the handler is detached
                ' only when it was attached.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs whether or not the procedure succeeded, so the next read of each listed
                ' silo goes back to the database.
                CacheExpiry.ExpireProcessRelatedCache()
                conn.CloseConn() 'Always close the connection
                conn.Dispose()
            End Try
            Return result
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
