' Runs the stored procedure usp_ProcessSalesOrder_Cancel for one sales order and returns a
' ProcResult with the outcome, timing and any server messages. Execute builds the single input
' parameter, opens a connection with the credentials given to the constructor, runs the procedure
' as a non-query, and hands success or the caught exception to Finalise. Server messages reach the
' result through Proc_InfoMessage, which appends to the _infoMessage field that Execute resets on
' each call. On every run, including failures, related caches are expired and the connection is
' closed. The show and hide hourglass callbacks bracket the whole call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_Cancel
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(byVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean

        Get

            Return (
                From item As CacheItem In CacheItemList
                Where item.CacheItemID = id
                ).Any()

        End Get

    End Property

    ''' <summary>
    ''' Default cache name for this silo; it is not read anywhere in this class.
    ''' </summary>
    Friend Property CacheName As String = "SalesOrder_Cancel"

    Public Function Execute(
        Optional ByVal SalesOrderID As Integer? = Nothing
    ) As ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        ' Activity time is stamped before any work, so it updates even when the call later fails.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            'Setup input params
            parameters.Add(ParameterHelper.CreateParameter(
            "SalesOrderID",
            SqlDbType.Int,
            ParameterDirection.Input,
            SalesOrderID
            ))


            ' The result is built before the inner Try so that the Catch and Finally blocks can
            ' finalise it and attach messages.
            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessSalesOrder_Cancel",
                .RootName = "SalesOrder_Cancel",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            ' this should only kick off if showDALHourGlass isn't ''Nothing''
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlClient.SqlCommand
            ' Ticks are taken before the connection opens, so the time passed to Finalise includes
            ' connecting.
            Dim startTicks As Int64 = DateTime.Now.Ticks
            Try

                _infoMessage = New Text.StringBuilder
                ' A failed open becomes a plain Exception, which the general Catch below records
                ' in the result rather than letting it escape.
                If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up for this procedure from the data layer rather than
                ' using the command default.
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_Cancel)

                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' The handler is attached just before execution so that messages raised while the
                ' procedure runs are captured; the Finally block detaches it.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks)

            Catch ex As SqlClient.SqlException

                ' SqlException must be caught before Exception, since it derives from it and would
                ' otherwise be recorded as a general error.
                result.Finalise(webUserName, startTicks, sqlException:=ex)

            Catch ex As Exception

                result.Finalise(webUserName, startTicks, exception:=ex)

            Finally
                ' Set on failure too, so the result carries whatever messages arrived before the
                ' error.
                result.Information = _infoMessage
                ' Connection is still Nothing if the open failed before it was assigned, so
                ' detaching is skipped then.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If


                ' Caches are expired even when the procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            ' this should only kick off if hideDALHourGlass isn't ''Nothing''
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Dim _infoMessage As Text.StringBuilder

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub

End Class
End Namespace
