' Runs the WooCommerce export refresh stored procedure, then clears the cached reads of five
' WooCommerce export silos so their next Get reloads from the database. Execute opens a connection
' and attaches a handler that appends each server info message to a StringBuilder. It then runs
' the procedure with no parameters and returns a ProcResult carrying the outcome and those
' messages. The cache clearing sits in a Finally block, so it happens whether the procedure
' succeeds, fails or the connection cannot be opened.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace DAL.Silos.WooCommerceExport_Refresh
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each Execute, filled by Proc_InfoMessage and handed to the result as
    ''' is.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_Refresh"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property
    ''' <summary>
    ''' SQL and connection errors are recorded on the result through Finalise instead of being
    ''' thrown to the caller.
    ''' </summary>
    Public Function Execute() As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            Dim result As New ProcResult
            result.ProcName = "usp_ProcessWooCommerceExport_Refresh"
            result.RootName = "WooCommerceExport_Refresh"
            result.Parameters = parameters
            result.ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.PROCESS

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim startTicks = Date.Now.Ticks
            Try
                _infoMessage = New StringBuilder
                ' OpenConn reports failure by returning False; throwing routes it to the general
                ' Catch with the connection's error text.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                Else
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceExport_Refresh)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())
                    '    Attach the info message event handler
                    ' SQL Server delivers PRINT output and low-severity RAISERROR messages through
                    ' InfoMessage instead of raising them as errors.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks)
                End If
            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, , , sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Assigned in Finally so messages printed before an error are still returned.
                result.Information = _infoMessage
                ' cmd.Connection is set only after a successful open, so the check skips
                ' RemoveHandler when nothing was attached.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs on every outcome, before the connection is closed.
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
    ''' Each message becomes one line, in arrival order.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

Public Class CacheExpiry
    ''' <summary>
    ''' Empties each silo's CacheItemList reached through RENNONOR.DataLayer; for the Product and
    ''' ProductTag silos, an empty list makes the next Get find no MasterData and query the database
    ''' again.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.WooCommerceExport_Category.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_Product.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductCategory.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductTag.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_Tag.CacheItemList.Clear()
    End Sub

End Class
End Namespace
