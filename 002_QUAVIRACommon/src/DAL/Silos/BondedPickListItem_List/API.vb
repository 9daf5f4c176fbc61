' Serves bonded pick list item list queries from an in-memory cache kept per API instance, running
' the list stored procedure only when no cached result can answer the request. Each Get call drops
' expired entries, looks for a cached item whose keys cover the request, queries the database and
' stores the result on a miss, then narrows the chosen item's rows with ApplyLinq so the caller
' receives a filtered copy. Timeout, expiry and row limit for the procedure come from
' RENNONOR.DataLayer.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickListItem_List
Public Class API

#Region "Properties"

    ''' <summary>
    ''' Shared by all Get calls on this instance; BlockingCollection lets concurrent callers add and
    ''' take entries without an explicit lock.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedPickListItem_List"

#End Region

#Region "Constructors"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "GetCacheItem"

    ''' <summary>
    ''' The arguments are both the cache lookup key and the stored procedure's parameters; HasStock
    ''' and IsNotZero default to False, which ApplyLinq treats as no restriction.
    ''' </summary>
    Public Function [Get](Optional DBSearchText As String = Nothing, Optional BondedPickListID As Integer? = Nothing, Optional HasStock As Boolean = False, Optional IsNotZero As Boolean = False, Optional ProducerID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional SupplierID As Integer? = Nothing) As CacheItem
        Dim searchCacheItem = New CacheItem(DBSearchText, BondedPickListID, HasStock, IsNotZero, ProducerID, ProductID, PurchaseOrderNo, SupplierID) With {
            .ProcName = "usp_GetBondedPickListItem_List", ' <><><>
            .RootName = "BondedPickListItem_List", ' <><><>
            .RootDisplayName = "BondedPickListItem_List"
        } ' <><><>

        Dim webUserName As String = Nothing

        ' MOD START 101878
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' MOD END 101878

            ' Remove any expired cache items
            ' MOD START 128044
            Dim keptItems As New List(Of CacheItem)
            Dim takenItem As CacheItem = Nothing
            ' Expired items are removed by draining the collection and putting back only those
            ' expiring after now, since a BlockingCollection cannot remove a chosen element in
            ' place.
            While CacheItemList.TryTake(takenItem)
                If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
            End While
            For Each keptItem In keptItems
                CacheItemList.Add(keptItem)
            Next 'keptItem
            ' MOD END 128044

            ' Check the cache for a stored result
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items are tried latest-expiry first, so the newest match wins. A truncated
                ' result lacks rows beyond MaxRows, so it can only serve an identical request and
                ' every key must match exactly.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(cachedItem.BondedPickListID, BondedPickListID) AndAlso GeneralHelpers.ExactMatch(cachedItem.HasStock, HasStock) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsNotZero, IsNotZero) AndAlso GeneralHelpers.ExactMatch(cachedItem.ProducerID, ProducerID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderNo, PurchaseOrderNo) AndAlso GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) Then ' <><><>
                        searchCacheItem = cachedItem
                        Exit For
                    End If
                Else
                    ' A complete result can serve a narrower request: DBSearchText and
                    ' BondedPickListID must match, but any other cached key that is False or has
                    ' no value acts as a wildcard and ApplyLinq filters the rows afterwards. For
                    ' example, a cached item with no ProductID answers a request for ProductID 5,
                    ' while a cached HasStock True item cannot answer HasStock False because its
                    ' rows are already restricted. VB string = treats Nothing and an empty string
                    ' as equal.
                    If cachedItem.DBSearchText = DBSearchText AndAlso GeneralHelpers.ExactMatch(cachedItem.BondedPickListID, BondedPickListID) AndAlso (Not (cachedItem.HasStock) OrElse cachedItem.HasStock = HasStock) AndAlso (Not (cachedItem.IsNotZero) OrElse cachedItem.IsNotZero = IsNotZero) AndAlso (Not (cachedItem.ProducerID.HasValue) OrElse GeneralHelpers.ExactMatch(cachedItem.ProducerID, ProducerID)) AndAlso (Not (cachedItem.ProductID.HasValue) OrElse GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID)) AndAlso (Not (cachedItem.PurchaseOrderNo.HasValue) OrElse GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderNo, PurchaseOrderNo)) AndAlso (Not (cachedItem.SupplierID.HasValue) OrElse GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID)) Then ' <><><>
                        searchCacheItem = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' No MasterData means no cached item matched, so the database is queried; the current
            ' tick count becomes the new entry's ID.
            If searchCacheItem.MasterData Is Nothing Then

                ' Assign the new CacheItem an ID
                searchCacheItem.CacheItemID = Date.Now.Ticks

                searchCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedPickListItem_List) ' <><><>
                searchCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedPickListItem_List) ' <><><>
                searchCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedPickListItem_List) ' <><><>

                Dim conn = New Connection()
                Dim cmd As SqlCommand
                Dim adapter = New SqlDataAdapter()
                Dim objDataTable As New DataTable
                Dim startTicks = Date.Now.Ticks
                searchCacheItem.Parameters = searchCacheItem.SQLParameters
                Try
                    ' MOD START 42734
                    RENNONOR.ShowDALHourGlass?.Invoke() ' ADD 42762
                    ' A failed open is raised as an exception so the general Catch below records
                    ' it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' MOD END 42734
                        Throw New Exception(conn.ConnectionError)
                    Else
                        cmd = New SqlCommand With {
                                    .Connection = conn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = searchCacheItem.QueryTimeout,
                                    .CommandText = searchCacheItem.ProcName
                                }

                        cmd.Parameters.AddRange(searchCacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        objDataTable.BeginLoadData()
                        adapter.Fill(objDataTable)
                        objDataTable.EndLoadData()

                        Dim lngRowCount = objDataTable.Rows.Count
                        ' MaxRows is nullable; with no value the comparison gives no result and
                        ' the table is kept whole. Example: 1200 rows with MaxRows 1000 sets
                        ' IsMaxRows and keeps the first 1000; MaxRows 0 keeps only the column
                        ' structure.
                        If lngRowCount > searchCacheItem.MaxRows Then
                            searchCacheItem.IsMaxRows = True
                            objDataTable = If(searchCacheItem.MaxRows.Value > 0, objDataTable.AsEnumerable.Take(searchCacheItem.MaxRows.Value).CopyToDataTable, objDataTable.Clone())
                        End If

                        ' Add the new info to the cache, return the CACHE_ITEM object
                        searchCacheItem.MasterData = objDataTable
                        ' Only a successful fill reaches this point, so a failed query is never
                        ' added to the cache.
                        CacheItemList.Add(searchCacheItem)
                        searchCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    End If

                Catch ex As SqlException
                    ' SQL errors and other errors go into different Finalise arguments; in both
                    ' cases the item is returned below unfiltered when Success reports failure.
                    searchCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    searchCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs after success or failure so the connection and adapter are released on
                    ' every miss.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                If Not searchCacheItem.Success Then
                    Return searchCacheItem
                End If

            End If

            If searchCacheItem.IsMaxRows Then
                ' Invoked for fresh and cached truncated results alike, before filtering.
                RENNONOR.HandleDALIsMaxRows?.Invoke(searchCacheItem)
            End If

            ' Apply LINQ filters (optional)
            Return searchCacheItem.ApplyLinq(HasStock, IsNotZero, ProducerID, ProductID, PurchaseOrderNo, SupplierID) ' <><><>

            ' MOD START 101878
        Finally
            ' Runs on every exit, including early returns and exceptions, although
            ' ShowDALHourGlass is invoked only on a cache miss.
            RENNONOR.HideDALHourGlass?.Invoke() ' ADD 42762
        End Try
        ' MOD END 101878

    End Function

#End Region

#Region "CacheExists"

    ''' <summary>
    ''' As the Default property it lets callers write api(id) to ask whether an entry with that
    ''' CacheItemID is present in the cache.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

End Class
End Namespace
