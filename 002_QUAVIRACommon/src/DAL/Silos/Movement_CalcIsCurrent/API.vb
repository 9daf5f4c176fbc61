' Runs usp_ProcessMovement_CalcIsCurrent with no parameters and reports the outcome as a
' ProcResult, whose Information holds any server info messages. Execute opens a connection and
' attaches a handler that appends each message to the shared _infoMessage builder, then executes.
' In Finally it detaches the handler, calls CacheExpiry.ExpireProcessRelatedCache and closes the
' connection, so the expiry call runs whether the procedure succeeded or failed. The cache list
' and CacheExists have the same shape as in Movement_BrokingStock, but Execute never adds to the
' list.
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_CalcIsCurrent
Public Class API

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "Movement_CalcIsCurrent"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Shared by all calls on this instance; each Execute replaces it before running and passes it
    ''' to its result.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Function Execute() As ProcResult

        ' Stays empty, and the same empty list is recorded on the result.
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessMovement_CalcIsCurrent",
                .RootName = "Movement_CalcIsCurrent",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection()
            Dim cmd As New SqlCommand()
            Dim startTicks As Long = Date.Now.Ticks

            Try

                ' Created before the connection opens, so the result's Information is an empty
                ' builder even when the open fails.
                _infoMessage = New StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_CalcIsCurrent)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                ' Messages the server raises during ExecuteNonQuery reach Proc_InfoMessage through
                ' this handler.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                ' cmd.Connection is still Nothing if the open failed before it was assigned, hence
                ' the check.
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

    ''' <summary>
    ''' Each message goes on its own line, in the order received.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
