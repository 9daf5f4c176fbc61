' Runs usp_ProcessSalesOrder_CalcTotals for an optional sales order ID and returns a ProcResult
' that carries the outcome, so errors inside the call are recorded rather than thrown. Execute
' builds the parameter and the result, opens a connection with the constructor's credentials, and
' attaches Proc_InfoMessage so server messages collect in _infoMessage. It then executes the
' procedure without reading any rows. Success, SQL errors and other errors each go through
' result.Finalise. On every path the messages are copied into the result, the handler is removed,
' CacheExpiry.ExpireProcessRelatedCache is called and the connection is closed.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Helpers.Extensions
Imports QUAVIRA.Common.DataTypes
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_CalcTotals
Public Class API

    'Object needed for DB connections
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Concurrent store for this silo's cached items, which CacheExists searches. Nothing in this
    ''' class adds items to it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_CalcTotals"

    ''' <summary>
    ''' The check scans every cached item, so its cost grows with the size of the cache.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList
                    Where item.CacheItemID = id
                    ).Any()
        End Get
    End Property

    ''' <summary>
    ''' Collects server info messages for the current Execute call. It is replaced with a new buffer
    ''' on each call and handed to the result in the Finally block.
    ''' </summary>
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Keeps the credentials used to open every connection that Execute makes.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
        'Initialise parameters based on proc_SalesOrder_CalcTotals
        Dim Parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        ' The timestamp is set before any work, so activity is recorded even when the call later
        ' fails.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            Parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            'Initialise custom application result class
            Dim result As New ProcResult With {
                            .ProcName = "usp_ProcessSalesOrder_CalcTotals",
                            .RootName = "SalesOrder_CalcTotals",
                            .Parameters = Parameters,
                            .ProcType = Enums.ProcType.PROCESS 'Change ProcType based on type of stored procedure
            }

            'Initialise database connection and commands
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand()
            ' The start time is taken before the connection opens, so the timing passed to
            ' Finalise includes the time spent connecting.
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                _infoMessage = New StringBuilder
                'Open connection
                If Not conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password
                    ) Then
                    ' The generic Catch below turns this exception into a failed result, so a
                    ' connection that cannot be opened is reported through the result instead of
                    ' reaching the caller.
                    Throw New Exception(conn.ConnectionError)
                End If

                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure through GetQueryTimeout rather
                    ' than fixed here.
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_CalcTotals)

                    .CommandText = result.ProcName
                    .Parameters.AddRange(Parameters.ToArray)

                    'Open info messages handler
                    ' Attached before execution so messages printed while the procedure runs are
                    ' captured; the buffer starts empty on each call.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' No rows are read. The outcome is only what Finalise records plus the
                    ' messages gathered.
                    .ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                End With
            Catch ex As SqlException
                ' The three Finalise calls differ only in the error slot. The fifth argument
                ' carries SQL errors and the fourth carries any other exception, and both are
                ' Nothing on success.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                'Close info messages handler
                result.Information = _infoMessage
                ' If opening the connection failed, Connection was never set and no handler was
                ' attached, so removing the handler is skipped.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                'Expire process related cache
                CacheExpiry.ExpireProcessRelatedCache()

                'Close connection
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result
        Finally
            ' The outer Finally hides the busy indicator even if the inner Finally throws, for
            ' example from a cache clear.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        ' Each message is appended on its own line in the order it arrives.
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
