' Runs the usp_ProcessSalesOrder_CancelConfirmedSalesOrder stored procedure for one sales order
' and reports the outcome in a ProcResult instead of throwing. Execute opens a connection with the
' credentials given at construction and attaches Proc_InfoMessage, which collects server info
' messages into a shared buffer. It then runs the procedure and passes either success or the
' caught exception to Finalise. Cleanup always detaches the handler, clears the related caches
' through CacheExpiry and closes the connection. The outer Finally always hides the busy
' indicator.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_CancelConfirmedSalesOrder

    Public Class API

        ''' <summary>
        ''' Fixed at construction and reused for every Execute call on this instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' A new buffer is created at the start of each call, and Proc_InfoMessage appends to it
        ''' while the command runs.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        ''' <summary>
        ''' Per-instance cache list; within this class it is only read by CacheExists.
        ''' </summary>
        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_CancelConfirmedSalesOrder"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Errors from opening the connection or running the procedure are caught and recorded in
        ''' the returned result, so callers must check the result rather than rely on exceptions.
        ''' </summary>
        Public Function Execute(
            Optional SalesOrderID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Set before any database work, so it is updated even when the call fails.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                Dim result As New ProcResult _
        With {
            .ProcName = "usp_ProcessSalesOrder_CancelConfirmedSalesOrder",
            .RootName = "SalesOrder_CancelConfirmedSalesOrder",
            .Parameters = parameters,
            .ProcType = Enums.ProcType.PROCESS
        }

                ' The null-conditional call does nothing when no callback has been assigned.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As New SqlCommand
                ' Passed to Finalise on every path, so the result can measure time from this
                ' point.
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    _infoMessage = New System.Text.StringBuilder
                    ' A failed open is turned into an exception, which the general Exception catch
                    ' below records in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this particular procedure rather than taken
                    ' from a single default.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_CancelConfirmedSalesOrder)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached before execution so that messages raised during the call reach
                    ' _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' On success both exception arguments are Nothing. A SqlException goes in the
                    ' fifth position and any other exception in the fourth.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' This catch must stay before the general Exception catch, or SQL errors would
                    ' be recorded as ordinary exceptions.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Collected messages are attached to the result even when the procedure
                    ' failed.
                    result.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching keeps the handler from staying attached to the connection
                        ' after this call ends.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'remove any related caching that may now be invalid.
                    CacheExpiry.ExpireProcessRelatedCache()
                    ' The caches were already cleared above, even when the connection never
                    ' opened, so cached data is dropped on every outcome.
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

        ''' <summary>
        ''' Each server message goes on its own line, in the order the messages arrive.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
