' Reads and saves sales orders through stored procedures, keeping read results in an in-memory
' list of CacheItem objects. Get first drops expired items, then returns the matching cached item
' with the latest expiry. Only on a miss does it run usp_GetSalesOrder, cap the rows at the
' configured maximum and add the result to the list. Save passes each of its arguments to
' usp_SaveSalesOrder and returns the order ID that the procedure writes back. Both methods use the
' credentials given to the constructor, stamp activity time on RENNONOR and wrap their work in its
' hourglass callbacks.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder
Public Class API
    ''' <summary>
    ''' Server, database, user name and password from here open the connection in both Get and Save,
    ''' and they stay fixed for the life of the instance.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    '###----------------------------------------------------------###'
    '###---------------Caching and related code-------------------###'
    '###----------------------------------------------------------###'
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.AsEnumerable.Any(Function(c) c.CacheItemID = id)
        End Get
    End Property
    '###----------------------------------------------------------###'
    '###-----------------End Caching and related code-------------###'
    '###----------------------------------------------------------###'
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder" 'For Cache Might want to change this to Name of Item type cached
    ''' <summary>
    ''' On a hit the returned object is the cached instance itself, so the caller shares it with the
    ''' cache and with later Get calls.
    ''' </summary>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim ReturnItem As CacheItem = New CacheItem(SalesOrderID)
        ReturnItem.ProcName = "usp_GetSalesOrder"
        ReturnItem.RootName = "SalesOrder"
        ReturnItem.RootDisplayName = "SalesOrder"
        Dim webUserName As String = Nothing
        ' Stamped before any cache or database work, so a cache hit also counts as activity.
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Kill Old Schmoes out of the cache....This is just in case the cache is not played with for a period of time. I want to make sure all old crap is gone
            For i As Integer = 1 To CacheItemList.Count
                ' Each pass takes one item and puts it back only if it has not expired. The loop
                ' runs Count times, and BlockingCollection defaults to a first-in-first-out queue,
                ' so each item present at the start is checked once if no other thread changes the
                ' list. Example: three items with one expired leave two.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Sorting by ExpiryDateTime descending means that when several items match, the one
            ' expiring latest is taken. Both IsMaxRows branches stop at the first match.
            For Each cItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cItem.SalesOrderID, SalesOrderID) Then
                        ReturnItem = cItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cItem.SalesOrderID, SalesOrderID) Then
                        ReturnItem = cItem
                        Exit For
                    End If
                End If

            Next
            ' Items are added to the list only after MasterData is set, so a cache hit skips this
            ' block and runs no query.
            If ReturnItem.MasterData Is Nothing Then
                ' Date.Now.Ticks gives the new item a time-based ID, which is the value
                ' CacheExists looks up.
                ReturnItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit all come from RENNONOR.DataLayer, keyed by
                ' the usp_GetSalesOrder enum value.
                ReturnItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder)
                ReturnItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder)
                ReturnItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim ListData As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                ReturnItem.Parameters = ReturnItem.SQLParameters
                Try
                    ' The hourglass is shown only on a cache miss, while the outer Finally hides
                    ' it on every exit, including hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open throws with the connection's error text, and the general Catch
                    ' below passes it to Finalise like any other failure.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ReturnItem.QueryTimeout,
                            .CommandText = ReturnItem.ProcName
                        }
                        cmd.Parameters.AddRange(ReturnItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows, and EndLoadData restores them.
                        ListData.BeginLoadData()
                        adapter.Fill(ListData)
                        ListData.EndLoadData()
                        ' Example: MaxRows 500 and 620 rows returned keeps the first 500 and flags
                        ' IsMaxRows. If MaxRows is 0, an empty table with the same columns is
                        ' kept.
                        If ListData.Rows.Count > ReturnItem.MaxRows Then
                            ReturnItem.IsMaxRows = True
                            ListData = If(ReturnItem.MaxRows > 0, ListData.AsEnumerable.Take(ReturnItem.MaxRows).CopyToDataTable, ListData.Clone())
                        End If
                        ReturnItem.MasterData = ListData
                        ' The item joins the cache only after a successful fill, and before
                        ' Finalise runs.
                        CacheItemList.Add(ReturnItem)
                        ReturnItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    ' Finalise receives a SqlException in its fifth argument and any other
                    ' exception in its fourth.
                    ReturnItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ReturnItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    ' The connection and the adapter are disposed whether or not the query
                    ' succeeded.
                    conn.Dispose()
                    adapter.Dispose()

                End Try
                ' On failure the item is returned at once and skips the IsMaxRows callback below.
                If ReturnItem.Success = False Then
                    Return ReturnItem
                End If
            End If
            ' Runs for cache hits as well as fresh loads, so the handler is told each time a
            ' truncated result is returned.
            If ReturnItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnItem)
            End If

            Return ReturnItem
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Each argument becomes a stored-procedure parameter of the same name. Only SalesOrderID is
    ''' InputOutput, and the value the procedure leaves in it becomes the result's ReturnValue.
    ''' </summary>
    Public Function Save(ClientID As Integer?, DefaultDiscPercent As Decimal?, DeliveryExcVAT As Decimal?, DeliveryLocationID As Integer?, DispatchLocationID As Integer?, InvoiceDueDate As Date?, SaleByUID As Integer?, SaleLocationID As Integer?, SalesOrderID As Integer?, SellingClientID As Integer?, StockTypeID As Integer?, WooCommerceID As Integer?, WooCommerceNo As Integer?, DeliveryIncVAT As Decimal?, ClientPORef As String, InvoiceAddressID As Integer?, OrderContactID As Integer?) As ProcResult
        Dim Parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' These calls sit outside the inner Try, so an exception here reaches the caller
            ' instead of being recorded on a ProcResult. The outer Finally still hides the
            ' hourglass.
            Parameters.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            Parameters.Add(CreateParameter("DefaultDiscPercent", SqlDbType.Decimal, ParameterDirection.Input, DefaultDiscPercent))
            Parameters.Add(CreateParameter("DeliveryExcVAT", SqlDbType.Money, ParameterDirection.Input, DeliveryExcVAT))
            Parameters.Add(CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
            Parameters.Add(CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
            Parameters.Add(CreateParameter("InvoiceDueDate", SqlDbType.Date, ParameterDirection.Input, InvoiceDueDate))
            Parameters.Add(CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, SaleByUID))
            Parameters.Add(CreateParameter("SaleLocationID", SqlDbType.Int, ParameterDirection.Input, SaleLocationID))
            Parameters.Add(CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
            Parameters.Add(CreateParameter("SellingClientID", SqlDbType.Int, ParameterDirection.Input, SellingClientID))
            Parameters.Add(CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            Parameters.Add(CreateParameter("WooCommerceID", SqlDbType.Int, ParameterDirection.Input, WooCommerceID))
            Parameters.Add(CreateParameter("WooCommerceNo", SqlDbType.Int, ParameterDirection.Input, WooCommerceNo))
            Parameters.Add(CreateParameter("DeliveryIncVAT", SqlDbType.Money, ParameterDirection.Input, DeliveryIncVAT))
            Parameters.Add(CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef))
            Parameters.Add(CreateParameter("InvoiceAddressID", SqlDbType.Int, ParameterDirection.Input, InvoiceAddressID))
            Parameters.Add(CreateParameter("OrderContactID", SqlDbType.Int, ParameterDirection.Input, OrderContactID))
            Dim result As New ProcResult With {
                .ProcName = "usp_SaveSalesOrder",
                .RootName = "SalesOrder",
                .Parameters = Parameters,
                .ProcType = Enums.ProcType.SAVE}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(Parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The output is read back by the name @SalesOrderID. A DBNull there counts as
                    ' a failed save and goes to the general Catch.
                    If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for SalesOrderID")
                    End If
                    result.ReturnValue = cmd.Parameters("@SalesOrderID").Value
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Else
                    Throw New Exception(conn.ConnectionError)
                End If
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Sits in Finally, so ExpireSaveRelatedCache runs even when the procedure failed
                ' or the connection did not open.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Once the inner Try is reached, failures come back inside the ProcResult instead of
            ' being thrown.
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
