' Serves the bonded stock sale summary list through an in-memory cache of CacheItem objects held
' by the API class. Get first drops expired items, then looks for a cached item whose stored
' search can answer the new request. If none fits, it runs the usp_GetBondedStockSaleSummary_List
' stored procedure, trims the rows to the configured maximum and adds the new item to the cache.
' Either way, the chosen item is narrowed to the request by its ApplyLinq method. A cached item
' that hit the row cap is reused only for an identical search, while an uncapped one can serve
' narrower searches.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_List

Public Class API

    ''' <summary>
    ''' Supplies server, database, user name and password each time Get has to open a connection for
    ''' a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Get replaces this whole collection with a new one when any item has expired, rather than
    ''' removing items from it, so code should read it through this property each time.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedStockSaleSummary_List"

    ''' <summary>
    ''' Items get their ID from DateTime.Now.Ticks at the moment Get loads them, so callers look a
    ''' cache up by that value.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' The cache starts empty, so the first Get call always goes to the database.
    ''' </summary>
    Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the result of ApplyLinq on a reused or freshly loaded item, or, when loading fails,
    ''' the unfiltered new item after Finalise has recorded the error. Boolean flags left at their
    ''' default are False, which the matching below treats as "no filter".
    ''' </summary>
    Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ColourID As Integer? = Nothing, Optional ByVal FilterRegionID As Integer? = Nothing, Optional ByVal FilterVarietyID As Integer? = Nothing, Optional ByVal IsBiodynamic As Boolean = Nothing, Optional ByVal IsFineWine As Boolean = Nothing, Optional ByVal IsOrganic As Boolean = Nothing, Optional ByVal IsSparkling As Boolean = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal ProducerID As Integer? = Nothing, Optional ByVal ProductCategoryID As Integer? = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal ProductSubCategoryID As Integer? = Nothing, Optional ByVal ProductTypeID As Integer? = Nothing, Optional ByVal PurchaseOrderNo As Integer? = Nothing, Optional ByVal SalesOrderNo As Integer? = Nothing, Optional ByVal IsNotWWAgency As Boolean = Nothing, Optional ByVal IsWWAgency As Boolean = Nothing, Optional ByVal IsVegan As Boolean = Nothing, Optional ByVal IsVegetarian As Boolean = Nothing, Optional ByVal IsNotWooCommerce As Boolean = Nothing, Optional ByVal IsWooCommerce As Boolean = Nothing, Optional ByVal IsNonZeroStock As Boolean = Nothing) As CacheItem

        ' This new item is used only when no cached item matches, and it is replaced by the match
        ' otherwise.
        Dim result As New CacheItem(DBSearchText, ClientID, ColourID, FilterRegionID, FilterVarietyID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, PurchaseOrderNo, SalesOrderNo, IsNotWWAgency, IsWWAgency, IsVegan, IsVegetarian, IsNotWooCommerce, IsWooCommerce, IsNonZeroStock)

        ' These names are set on the new item only, since a matched item keeps the values it was
        ' built with.
        result.ProcName = "usp_GetBondedStockSaleSummary_List"
        result.RootName = "BondedStockSaleSummary_List"
        result.RootDisplayName = "BondedStockSaleSummary_List"

        Dim webUserName As String = Nothing

        ' Updated on every call, whether it is a cache hit or a database load.
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'remove expired cache items
            Dim expiredItems = (From item In CacheItemList Where item.ExpiryDateTime <= DateTime.Now).ToList
            ' The survivors are copied into a fresh queue-backed collection. For example, with
            ' three items of which one has expired, the new collection holds the other two.
            If expiredItems.Count > 0 Then
                CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)(New Concurrent.ConcurrentQueue(Of CacheItem)(CacheItemList.Except(expiredItems)))
            End If

            ' Items with the latest expiry are checked first, and the first item that fits wins,
            ' so the most recently loaded suitable data is reused.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A capped item holds only part of its rows, so it cannot stand in for another
                ' search and needs every parameter to match exactly.
                If item.IsMaxRows Then
                    'any older caches that matched this search, that had maxrows, 
                    'will deliver the same values to this latest search, which can be re-filtered in ApplyLinq()
                    If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                        GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                        GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso
                        GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) AndAlso
                        GeneralHelpers.ExactMatch(item.FilterVarietyID, FilterVarietyID) AndAlso
                        GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
                        GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso
                        GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso
                        GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso
                        GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
                        GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso
                        GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
                        GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                        GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
                        GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
                        GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso
                        GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) AndAlso
                        GeneralHelpers.ExactMatch(item.IsNotWWAgency, IsNotWWAgency) AndAlso
                        GeneralHelpers.ExactMatch(item.IsWWAgency, IsWWAgency) AndAlso
                        GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso
                        GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
                        GeneralHelpers.ExactMatch(item.IsNotWooCommerce, IsNotWooCommerce) AndAlso
                        GeneralHelpers.ExactMatch(item.IsWooCommerce, IsWooCommerce) AndAlso
                        GeneralHelpers.ExactMatch(item.IsNonZeroStock, IsNonZeroStock) Then

                        result = item
                        Exit For
                    End If
                Else
                    ' An uncapped item must share the same search text, because ApplyLinq is not
                    ' given the text and cannot re-filter by it.
                    If item.DBSearchText <> DBSearchText Then
                        Continue For
                    End If

                    ' A cached ID of Nothing means the item loaded rows for all clients, so any
                    ' requested ClientID can be filtered out of it later. A cached value must
                    ' equal the request.
                    If item.ClientID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then

                        Continue For
                    End If

                    If item.ColourID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then

                        Continue For
                    End If

                    ' Region and variety filters always need an exact match because they are not
                    ' passed to ApplyLinq.
                    If Not GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) Then
                        Continue For
                    End If

                    If Not GeneralHelpers.ExactMatch(item.FilterVarietyID, FilterVarietyID) Then
                        Continue For
                    End If

                    ' A cached True means the item holds only matching rows, so it can serve only
                    ' a request that also asks for True. A cached False holds all rows and can
                    ' serve either. For example, a cache loaded with IsVegan False serves an
                    ' IsVegan True request, but not the reverse.
                    If item.IsBiodynamic AndAlso item.IsBiodynamic <> IsBiodynamic Then
                        Continue For
                    End If

                    If item.IsFineWine AndAlso item.IsFineWine <> IsFineWine Then
                        Continue For
                    End If

                    If item.IsOrganic AndAlso item.IsOrganic <> IsOrganic Then
                        Continue For
                    End If

                    If item.IsSparkling AndAlso item.IsSparkling <> IsSparkling Then
                        Continue For
                    End If

                    If item.LocationID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then

                        Continue For
                    End If

                    If item.ProducerID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then

                        Continue For
                    End If

                    If item.ProductCategoryID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then

                        Continue For
                    End If

                    If item.ProductID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then

                        Continue For
                    End If

                    If item.ProductSubCategoryID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then

                        Continue For
                    End If

                    If item.ProductTypeID IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then

                        Continue For
                    End If

                    If item.PurchaseOrderNo IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then

                        Continue For
                    End If

                    If item.SalesOrderNo IsNot Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) Then

                        Continue For
                    End If

                    If item.IsNotWWAgency AndAlso item.IsNotWWAgency <> IsNotWWAgency Then
                        Continue For
                    End If

                    If item.IsWWAgency AndAlso item.IsWWAgency <> IsWWAgency Then
                        Continue For
                    End If

                    If item.IsVegan AndAlso item.IsVegan <> IsVegan Then
                        Continue For
                    End If

                    If item.IsVegetarian AndAlso item.IsVegetarian <> IsVegetarian Then
                        Continue For
                    End If

                    If item.IsNotWooCommerce AndAlso item.IsNotWooCommerce <> IsNotWooCommerce Then
                        Continue For
                    End If

                    If item.IsWooCommerce AndAlso item.IsWooCommerce <> IsWooCommerce Then
                        Continue For
                    End If

                    If item.IsNonZeroStock AndAlso item.IsNonZeroStock <> IsNonZeroStock Then
                        Continue For
                    End If

                    ' Every test passed, so this item's rows are a superset of the request and
                    ' ApplyLinq narrows them.
                    result = item
                    Exit For
                End If
            Next

            ' Items are added to the cache only after MasterData is set, so in practice this
            ' branch runs when no cached item matched.
            If result.MasterData Is Nothing Then 'needs to be (re)loaded 
                ' The load time in ticks becomes the item's ID, which the CacheExists indexer
                ' looks up.
                result.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap come from per-procedure settings in the data
                ' layer, not from the caller.
                result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_List)
                result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_List)
                result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_List)

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim rowData As New DataTable 'holds the master list
                ' Passed to Finalise so it can work out how long the load took.
                Dim startTicks As Int64 = DateTime.Now.Ticks  'date required to populate cache item and/or the log table
                Dim sqlRows As Integer 'rows returned by the proc

                result.Parameters = result.SQLParameters

                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection's error text,
                    ' which the general Catch below hands to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }

                    ' The parameters built from the search values are sent to the procedure as its
                    ' inputs.
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' the adapter fills the table, and EndLoadData restores them.
                    rowData.BeginLoadData()
                    adapter.Fill(rowData)
                    rowData.EndLoadData()

                    sqlRows = rowData.Rows.Count

                    ' For example, with MaxRows 500 and 620 rows returned, the item is flagged and
                    ' keeps only the first 500 rows.
                    If sqlRows > result.MaxRows Then
                        result.IsMaxRows = True
                        ' With a cap of zero or less, Clone keeps the columns but no rows, since
                        ' CopyToDataTable throws on an empty sequence.
                        rowData = If(result.MaxRows > 0, rowData.AsEnumerable.Take(result.MaxRows).CopyToDataTable, rowData.Clone())
                    End If

                    result.MasterData = rowData
                    ' The item is cached only when the fill succeeds, because either catch skips
                    ' this line.
                    Me.CacheItemList.Add(result)

                    ' Finalise receives whichever exception was caught, or Nothing on success, and
                    ' the later Success check depends on it.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors are passed to Finalise in their own argument, apart from other
                    ' exceptions.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on success and failure alike, so the connection and adapter are always
                    ' released.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed load returns before ApplyLinq, and the item was never added to the
                ' cache.
                If Not result.Success Then Return result

            End If 'cache not loaded

            ' Runs for capped items whether they were just loaded or taken from the cache. Nothing
            ' happens if no handler is set.
            If result.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            'always apply the filtering to all cached results (max rows deliver all rows, the rest apply filters)
            Return result.ApplyLinq(ClientID, ColourID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, PurchaseOrderNo, SalesOrderNo, IsNotWWAgency, IsWWAgency, IsVegan, IsVegetarian, IsNotWooCommerce, IsWooCommerce, IsNonZeroStock)

        Finally
            ' Runs on every call, including cache hits where the hourglass was never shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

Public Class CacheExpiry

End Class 'CacheExpiry

End Namespace
