' Serves the results of the usp_GetMovement_TotalStockList stored procedure through an in-memory
' cache that each API instance holds. Get first drops expired entries, then looks for a cached
' result it can reuse. A truncated result must match every filter exactly, while a complete result
' can serve a narrower request. On a miss it runs the procedure, caps the rows, stores the item
' and records the outcome through Finalise. The returned item goes through ApplyLinq with the
' request's filters, and the outer Finally always invokes the hide-hourglass callback.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_TotalStockList
Public Class API

    ''' <summary>
    ''' Read only when Get opens a connection on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. An entry stays until the purge loop in Get finds
    ''' it past its ExpiryDateTime.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_TotalStockList"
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
    ''' Boolean parameters defaulting to Nothing become False, so an omitted flag and an explicit
    ''' False are the same request in both cache matching and ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional DBSearchText As String = Nothing, Optional FilterSupplierID As Integer? = Nothing, Optional FilterSupplierQuoteID As Integer? = Nothing, Optional HasDutyPaidStock As Boolean = Nothing, Optional IsActive As Boolean = Nothing, Optional IsBiodynamic As Boolean = Nothing, Optional IsDutyPaidStockRequired As Boolean = Nothing, Optional IsFineWine As Boolean = Nothing, Optional IsOrganic As Boolean = Nothing, Optional IsRecentLowDutyPaidStock As Boolean = Nothing, Optional IsSparkling As Boolean = Nothing, Optional IsStockItem As Boolean = Nothing, Optional IsVegan As Boolean = Nothing, Optional IsVegetarian As Boolean = Nothing, Optional ProductCategoryID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing, Optional ProductTagID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional Vintage As Integer? = Nothing, Optional ProducerID As Integer? = Nothing, Optional IsAgency As Boolean = Nothing, Optional IsVindies As Boolean = Nothing) As CacheItem
        ' Starts with no MasterData. A cache hit replaces it, and that missing data is how the
        ' miss check below tells the two cases apart.
        Dim NewCache As New CacheItem(DBSearchText, FilterSupplierID, FilterSupplierQuoteID, HasDutyPaidStock, IsActive, IsBiodynamic, IsDutyPaidStockRequired, IsFineWine, IsOrganic, IsRecentLowDutyPaidStock, IsSparkling, IsStockItem, IsVegan, IsVegetarian, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTagID, ProductTypeID, Vintage, ProducerID, IsAgency, IsVindies) With {.ProcName = "usp_GetMovement_TotalStockList", .RootName = "Movement_TotalStockList", .RootDisplayName = "Movement_TotalStockList"}

        'check cache
        Dim webUserName As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Delete obsolete caches
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Get most recent matching cache
            For Each item In CacheItemList.OrderByDescending(Function(_item) _item.ExpiryDateTime)
                ' A truncated result is missing rows, so it can only be reused for an identical
                ' request. Entries are scanned newest expiry first, so the most recently created
                ' match wins.
                If item.IsMaxRows AndAlso
                ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                ExactMatch(item.FilterSupplierID, FilterSupplierID) AndAlso
                ExactMatch(item.FilterSupplierQuoteID, FilterSupplierQuoteID) AndAlso
                ExactMatch(item.HasDutyPaidStock, HasDutyPaidStock) AndAlso
                ExactMatch(item.IsActive, IsActive) AndAlso
                ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
                ExactMatch(item.IsDutyPaidStockRequired, IsDutyPaidStockRequired) AndAlso
                ExactMatch(item.IsFineWine, IsFineWine) AndAlso
                ExactMatch(item.IsOrganic, IsOrganic) AndAlso
                ExactMatch(item.IsRecentLowDutyPaidStock, IsRecentLowDutyPaidStock) AndAlso
                ExactMatch(item.IsSparkling, IsSparkling) AndAlso
                ExactMatch(item.IsStockItem, IsStockItem) AndAlso
                ExactMatch(item.IsVegan, IsVegan) AndAlso
                ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
                ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
                ExactMatch(item.ProductID, ProductID) AndAlso
                ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
                ExactMatch(item.ProductTagID, ProductTagID) AndAlso
                ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
                ExactMatch(item.Vintage, Vintage) AndAlso
                ExactMatch(item.ProducerID, ProducerID) AndAlso
                ExactMatch(item.IsAgency, IsAgency) AndAlso
                ExactMatch(item.IsVindies, IsVindies) Then NewCache = item : Exit For
                ' A complete result can serve a request that adds filters the cached query did not
                ' apply, because ApplyLinq narrows it afterwards. Example: a cached item with
                ' IsOrganic False and no ProductID serves a request for IsOrganic True and
                ' ProductID 42. A cached IsOrganic True item cannot serve an IsOrganic False
                ' request. Search text, supplier, quote and tag must match exactly because
                ' ApplyLinq does not receive them.
                If Not item.IsMaxRows AndAlso
                item.DBSearchText = DBSearchText AndAlso
                ExactMatch(item.FilterSupplierID, FilterSupplierID) AndAlso
                ExactMatch(item.FilterSupplierQuoteID, FilterSupplierQuoteID) AndAlso
                    (Not item.HasDutyPaidStock OrElse item.HasDutyPaidStock = HasDutyPaidStock) AndAlso
                    (Not item.IsActive OrElse item.IsActive = IsActive) AndAlso
                    (Not item.IsBiodynamic OrElse item.IsBiodynamic = IsBiodynamic) AndAlso
                    (Not item.IsDutyPaidStockRequired OrElse item.IsDutyPaidStockRequired = IsDutyPaidStockRequired) AndAlso
                    (Not item.IsFineWine OrElse item.IsFineWine = IsFineWine) AndAlso
                    (Not item.IsOrganic OrElse item.IsOrganic = IsOrganic) AndAlso
                    (Not item.IsRecentLowDutyPaidStock OrElse item.IsRecentLowDutyPaidStock = IsRecentLowDutyPaidStock) AndAlso
                    (Not item.IsSparkling OrElse item.IsSparkling = IsSparkling) AndAlso
                    (Not item.IsStockItem OrElse item.IsStockItem = IsStockItem) AndAlso
                    (Not item.IsVegan OrElse item.IsVegan = IsVegan) AndAlso
                    (Not item.IsVegetarian OrElse item.IsVegetarian = IsVegetarian) AndAlso
                    (Not item.ProductCategoryID.HasValue OrElse ExactMatch(item.ProductCategoryID, ProductCategoryID)) AndAlso
                    (Not item.ProductID.HasValue OrElse ExactMatch(item.ProductID, ProductID)) AndAlso
                    (Not item.ProductSubCategoryID.HasValue OrElse ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID)) AndAlso
                    ExactMatch(item.ProductTagID, ProductTagID) AndAlso
                    (Not item.ProductTypeID.HasValue OrElse ExactMatch(item.ProductTypeID, ProductTypeID)) AndAlso
                    (Not item.Vintage.HasValue OrElse ExactMatch(item.Vintage, Vintage)) AndAlso
                    (Not item.ProducerID.HasValue OrElse ExactMatch(item.ProducerID, ProducerID)) AndAlso
                    (Not item.IsAgency OrElse item.IsAgency = IsAgency) AndAlso
                    (Not item.IsVindies OrElse item.IsVindies = IsVindies) Then NewCache = item : Exit For
            Next

            ' No reusable entry was found, so the procedure is queried.
            If NewCache.MasterData Is Nothing Then

                ' Current ticks become the ID that the CacheExists indexer looks up.
                NewCache.CacheItemID = DateTime.Now.Ticks
                NewCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_TotalStockList)
                NewCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_TotalStockList)
                NewCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_TotalStockList)

                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim DT As New DataTable

                Dim startTicks As Long = DateTime.Now.Ticks
                NewCache.Parameters = NewCache.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open throws, so it is handled by the general Catch and Finalise
                    ' like any other error.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    Cmd = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = NewCache.QueryTimeout,
                        .CommandText = NewCache.ProcName
                    }

                    ' Uses the filters the CacheItem was constructed with, so the stored entry
                    ' reflects exactly the query that produced its rows.
                    Cmd.Parameters.AddRange(NewCache.SQLParameters.ToArray())
                    adapter.SelectCommand = Cmd

                    DT.BeginLoadData()
                    adapter.Fill(DT)
                    DT.EndLoadData()

                    Dim NewMaxRows As Integer = DT.Rows.Count

                    ' Example: MaxRows 500 and 612 rows keeps the first 500 and sets IsMaxRows.
                    ' MaxRows 0 with any rows leaves an empty table that still has the columns.
                    If NewMaxRows > NewCache.MaxRows Then
                        NewCache.IsMaxRows = True
                        DT = If(NewCache.MaxRows > 0, DT.AsEnumerable.Take(NewCache.MaxRows).CopyToDataTable, DT.Clone())
                    End If
                    NewCache.MasterData = DT

                    ' Added only after Fill succeeds. An exception skips this line, so failed
                    ' queries are never cached.
                    CacheItemList.Add(NewCache)

                    NewCache.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' A SqlException goes to a different optional argument of Finalise than other
                    ' exceptions.
                    NewCache.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    NewCache.Finalise(webUserName, startTicks, , ex)
                Finally
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    ' Runs even when the open failed, because Conn was created before the Try.
                    Conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failure returns early, skipping the max-rows handler and ApplyLinq. The outer
                ' Finally still hides the hourglass.
                If Not NewCache.Success Then Return NewCache

            End If

            ' Fires for cached truncated hits as well as fresh ones.
            If NewCache.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(NewCache)
            ' The filtering here is what lets a broader cached result from the second match branch
            ' answer a narrower request.
            Return NewCache.ApplyLinq(HasDutyPaidStock, IsActive, IsBiodynamic, IsDutyPaidStockRequired, IsFineWine, IsOrganic, IsRecentLowDutyPaidStock, IsSparkling, IsStockItem, IsVegan, IsVegetarian, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, Vintage, ProducerID, IsAgency, IsVindies)

        Finally
            ' Runs on every exit, including the early failure return, although the hourglass is
            ' only shown on a miss.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
