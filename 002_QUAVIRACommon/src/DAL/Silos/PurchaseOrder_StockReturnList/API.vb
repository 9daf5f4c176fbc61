' Serves the results of the usp_GetPurchaseOrder_StockReturnList stored procedure through an
' in-memory cache keyed by five filter arguments. Get first drops expired items, then looks for a
' stored item whose filters fit, taking the latest expiry first. Only when none fits does it open
' a connection with the constructor's credentials, run the procedure, cut an oversized result to
' MaxRows and add the new item to CacheItemList. Either way, the stored table is passed through
' ApplyLinq with the order number and supplier before it is returned, and RENNONOR callbacks are
' invoked around the work.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_StockReturnList


#Region "API"

''' <summary>
''' Each instance keeps its own CacheItemList, so two instances built with different credentials
''' never share cached tables.
''' </summary>
Public Class API

#Region "Declarations"

    ''' <summary>
    ''' Set once by the constructor and used to open the connection on every cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region


#Region "Constructor"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region


#Region "Properties - Public"


#End Region


#Region "Properties - Friend"

    ''' <summary>
    ''' Holds every cached result for this procedure; Get removes expired items from it and adds
    ''' newly loaded ones, and it is Friend so other code in the assembly can empty it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "PurchaseOrder_StockReturnList"

    ''' <summary>
    ''' As the default property, api(id) reads this; the ID is the tick count that Get stores as
    ''' CacheItemID at load time, and items past their expiry still count until the next Get prunes
    ''' them.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' This is True when at least one item has this ID, so a duplicated ID also reports
            ' True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

#End Region


#Region "Methods - Public"

    ''' <summary>
    ''' On success this returns what ApplyLinq builds from the matched or newly loaded item; when
    ''' the query fails, it returns the unfiltered new item with its Success property left False.
    ''' </summary>
    Public Function [Get](Optional OrderFromDate As Date? = Nothing, Optional OrderToDate As Date? = Nothing, Optional DeliveryLocationID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional SupplierID As Integer? = Nothing) As CacheItem
        ' This item is kept only when no cached item fits the filters; ProcName becomes the
        ' command text of the query.
        Dim cacheItem = New CacheItem(OrderFromDate, OrderToDate, DeliveryLocationID, PurchaseOrderNo, SupplierID) With {.ProcName = "usp_GetPurchaseOrder_StockReturnList", .RootName = "PurchaseOrder_StockReturnList", .RootDisplayName = "PurchaseOrder_StockReturnList"}

        ' Stays Nothing throughout, and is passed as-is to every Finalise call.
        Dim webUserName As String = Nothing
        ' Updated on every call, whether the result comes from the cache or from the database.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '------------------------------------------------------------------------------------------------------------------------
            '   Remove all the cache items that have expired from the cache
            '------------------------------------------------------------------------------------------------------------------------
            For i As Integer = 1 To CacheItemList.Count
                ' Count is read once, and each pass takes one item and puts it back only if it has
                ' not expired. For example, with 3 items of which 1 has expired, the loop runs 3
                ' times and re-adds 2. If the list empties meanwhile, TryTake fails and AndAlso
                ' skips the expiry check on Nothing.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '------------------------------------------------------------------------------------------------------------------------
            '   Gets the cache item from the CacheItemList - starting with the most recent to the oldest
            '------------------------------------------------------------------------------------------------------------------------
            For Each item In (From AllItems In CacheItemList Order By AllItems.ExpiryDateTime Descending)
                ' A truncated item may lack rows for other order numbers or suppliers, so it is
                ' reused only when all five filters match exactly.
                If item.IsMaxRows Then
                    If item.OrderFromDate.ExactMatch(OrderFromDate) And item.OrderToDate.ExactMatch(OrderToDate) And item.DeliveryLocationID.ExactMatch(DeliveryLocationID) And item.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) And item.SupplierID.ExactMatch(SupplierID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' A complete item must match the dates and location. For example, a cached
                    ' item with no SupplierID still serves a request for supplier 7, and ApplyLinq
                    ' later narrows its rows to that supplier.
                    If Not item.OrderFromDate.ExactMatch(OrderFromDate) Then Continue For
                    If Not item.OrderToDate.ExactMatch(OrderToDate) Then Continue For
                    If Not item.DeliveryLocationID.ExactMatch(DeliveryLocationID) Then Continue For
                    If Not item.PurchaseOrderNo Is Nothing AndAlso Not item.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) Then Continue For
                    If Not item.SupplierID Is Nothing AndAlso Not item.SupplierID.ExactMatch(SupplierID) Then Continue For
                    cacheItem = item
                    Exit For
                End If

            Next


            '------------------------------------------------------------------------------------------------------------------------
            '   Cache Item exists it is used without needing to go back to the database
            '------------------------------------------------------------------------------------------------------------------------
            If cacheItem.MasterData Is Nothing Then

                ' MasterData is still Nothing only when the loop found no item to reuse. The
                ' timeout, expiry minutes and row limit are then read for this procedure from
                ' DataLayer settings.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_StockReturnList)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_StockReturnList)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_StockReturnList)


                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter

                Dim tbl As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                'reset parameters.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    ' The ?. operator skips the call when no callback is assigned.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    '------------------------------------------------------------------------------------------------------------------------
                    'Open Database Connection
                    '------------------------------------------------------------------------------------------------------------------------

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)


                    '------------------------------------------------------------------------------------------------------------------------
                    '   Initialise SQLCommand
                    '------------------------------------------------------------------------------------------------------------------------
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    '------------------------------------------------------------------------------------------------------------------------
                    '   Populates the DataTable With the data returns from the stored procedure
                    '------------------------------------------------------------------------------------------------------------------------
                    adapter.SelectCommand = cmd
                    ' Suspending load notifications and constraint checks while Fill runs, then
                    ' turning them back on, avoids per-row overhead.
                    tbl.BeginLoadData()
                    adapter.Fill(tbl)
                    tbl.EndLoadData()

                    '------------------------------------------------------------------------------------------------------------------------
                    '   Owing to the fact in some cases the cache we need to be concious on the number of the records (number of rows and columns), the first x rows will be returned.
                    '------------------------------------------------------------------------------------------------------------------------
                    If tbl.Rows.Count > cacheItem.MaxRows Then
                        ' If MaxRows is Nothing, the comparison above gives Nothing, which If
                        ' treats as False, so no cut is made. Marking IsMaxRows makes later
                        ' lookups require exact matches and triggers HandleDALIsMaxRows.
                        cacheItem.IsMaxRows = True
                        ' For example, with MaxRows 500 and 800 rows returned, the first 500 are
                        ' kept. If MaxRows is 0, an empty table with the same columns is kept.
                        tbl = If(cacheItem.MaxRows.Value > 0, tbl.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable, tbl.Clone())
                    End If

                    '------------------------------------------------------------------------------------------------------------------------
                    '   Load the Master Table and add to the cache
                    '------------------------------------------------------------------------------------------------------------------------
                    cacheItem.MasterData = tbl
                    ' The item is added only after Fill succeeds, so a failed query is never
                    ' cached and the next call tries again.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch SqlEx As SqlClient.SqlException
                    ' SQL errors go in a separate Finalise argument from other exceptions, so the
                    ' two kinds can be told apart.
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, SqlEx, False)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on both success and failure, so the connection is closed and the
                    ' adapter released even when Fill throws.
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed item skips the max-rows callback and ApplyLinq, and is returned with
                ' Success as Finalise left it.
                If Not cacheItem.Success Then Return cacheItem
            End If

            ' Runs for a new load and also for a cache hit on a truncated item.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            ' The order number and supplier are applied here, which the loose match above depends
            ' on when the cached item left either of them unset.
            Return cacheItem.ApplyLinq(PurchaseOrderNo, SupplierID)

        Finally
            ' Runs on every exit, including cache hits where the hour-glass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

#End Region


End Class

#End Region


End Namespace
