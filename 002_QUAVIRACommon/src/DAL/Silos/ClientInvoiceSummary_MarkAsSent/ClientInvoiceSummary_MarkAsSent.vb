' Runs the mark-as-sent stored procedure for a client invoice summary and reports database
' failures in a ProcResult instead of throwing them. Execute opens a connection with the
' credentials given to the constructor and collects server info messages through Proc_InfoMessage
' into a builder that the result receives. From its Finally block it then clears the cached
' ClientInvoiceSummary and CommType_ByClientInvoiceSummary data through CacheExpiry and closes the
' connection. The hourglass callbacks bracket the whole call.
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientInvoiceSummary_MarkAsSent
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub
    Private _infoMessage As System.Text.StringBuilder

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceSummary_MarkAsSent"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Omitting the ID sends a null ClientInvoiceSummaryID parameter value to the procedure.
    ''' </summary>
    Public Function Execute(Optional ClientInvoiceSummaryID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceSummaryID))
            Dim result As New ProcResult() With {.ProcName = "usp_ProcessClientInvoiceSummary_MarkAsSent",
                                                       .RootName = "ClientInvoiceSummary_MarkAsSent",
                                                       .Parameters = parameters,
                                                       .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.PROCESS}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                ' Recreated on each call so messages from an earlier Execute do not carry over;
                ' Proc_InfoMessage appends to whichever builder this field holds at that moment.
                Me._infoMessage = New StringBuilder
                If Not conn.OpenConn(Me._appDbCredentials.Server,Me._appDbCredentials.Database,
                                       Me._appDbCredentials.UserName,Me._appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                Else
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoiceSummary_MarkAsSent)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached just before execution and detached in Finally before the connection
                    ' closes, so only this call's messages land in the builder.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                End If
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Assigned in Finally so messages received before a failure still reach the
                ' result.
                result.Information = Me._infoMessage
                If Not cmd.Connection Is Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on success and failure alike, so the two caches are emptied after every
                ' attempt to execute.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        Me._infoMessage.AppendLine(e.Message)
    End Sub
End Class
''' <summary>
''' Empties the ClientInvoiceSummary and CommType_ByClientInvoiceSummary cache lists held by the
''' shared data layer.
''' </summary>
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
    End Sub
End Class
End Namespace
