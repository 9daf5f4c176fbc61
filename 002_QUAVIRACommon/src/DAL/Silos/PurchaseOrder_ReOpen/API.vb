Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_ReOpen
''' <summary>
''' Wraps the usp_ProcessPurchaseOrder_ReOpen stored procedure. _infoMessage is replaced on every
''' call, so one instance must not run Execute from two threads at once.
''' </summary>
Public Class API

    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_ReOpen"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    '**************************************************
    Public Function Execute(Optional PurchaseOrderID As System.Nullable(Of System.Int32) = Nothing) As Framework.ProcResult

        Dim result As Framework.ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        ' This is stamped before connecting, so a failed attempt still counts as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '### Add the incoming Params to our parameters collection
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

            '### Instantiate the ProcResult class to hold & track results of calling the DB (after the call is made)
            result = New Framework.ProcResult With {.ProcName = "usp_ProcessPurchaseOrder_ReOpen", .RootName = "PurchaseOrder_ReOpen", .Parameters = parameters, .ProcType = ProcType.PROCESS}

            ' It is shown inside the outer Try so the outer Finally always hides it, whatever
            ' fails below.
            RENNONOR.ShowDALHourGlass?.Invoke()

            '### Instantiate the Connection class to connect to the DB
            Dim conn As New Framework.Connection
            Dim cmd As New SqlCommand

            Dim startTicks As Int64 = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder

            Try

                ' OpenConn reports failure by returning False rather than by throwing. Throwing
                ' here sends its error text into the ProcResult through the general Catch.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_ReOpen)
                cmd.CommandText = result.ProcName

                cmd.Parameters.AddRange(parameters.ToArray)

                ' The handler is attached before ExecuteNonQuery, so low-severity server messages
                ' such as PRINT output raised during the procedure are collected.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                '### Now perform the Execution of the Proc
                cmd.ExecuteNonQuery()

                '### If no failure in the query executing, we get to this point. 
                '### Notify the user that the query completed and that we have some results to work with
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlException

                ' Errors are recorded, not rethrown, so callers must inspect the returned
                ' ProcResult to detect failure.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception

                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

            Finally

                ' Information is set on every path, so messages raised before an error are kept
                ' with the failed result.
                result.Information = _infoMessage
                ' Detach so this instance's handler is not called by the connection after the call
                ' ends.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                '### Now that we may have added a new CacheItem, Lets remove any out of date ListCache and/or ItemCache that we have stored
                CacheExpiry.ExpireProcessRelatedCache()

                '### Clean up the Connection (which will trap/swallow any Conn closing errors when its Disposed of)
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            ' The Return sits inside the outer Try, so the hourglass is hidden after the result is
            ' built.
            Return result

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function
    '**************************************************

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
