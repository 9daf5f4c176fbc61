' Returns bonded stock purchase summary rows for a search text and optional location, product and
' purchase order line IDs. Each call to Get first drops expired entries from the instance's shared
' CacheItemList. It then tries to reuse a cached result. If nothing matches, it runs the stored
' procedure and caps the rows at MaxRows. A successful result is cached. Every successful return
' goes through ApplyLinq, which hands back a filtered copy. Busy indicator hooks are shown only
' around the database query and hidden on every exit.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockPurchaseSummary_Search

    Public Class API

        ''' <summary>
        ''' Used only to open the database connection when Get finds no cached match.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance; an item is added only after its fill
        ''' succeeds, with MasterData already set.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "BondedStockPurchaseSummary_Search"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A Nothing ID means no filter on that column; the same values drive the cache lookup, the
        ''' SQL parameters and the final ApplyLinq filter.
        ''' </summary>
        Public Function [Get](Optional DBSearchText As String = Nothing,
                              Optional LocationID As Integer? = Nothing,
                              Optional ProductID As Integer? = Nothing,
                              Optional PurchaseOrderLineID As Integer? = Nothing) As CacheItem

            ' Stays the fresh, empty item unless a cached item replaces it; a Nothing MasterData
            ' later tells the code to query the database.
            Dim result As New CacheItem(DBSearchText, LocationID, ProductID, PurchaseOrderLineID)

            result.ProcName = "usp_GetBondedStockPurchaseSummary_Search"
            result.RootName = "BondedStockPurchaseSummary_Search"
            result.RootDisplayName = "BondedStockPurchaseSummary_Search"

            ' Never assigned, so Finalise always receives Nothing for it here.
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'ALWAYS remove expired objects from cache
                If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
                    ' Runs Count times and takes items from the default FIFO queue, putting
                    ' unexpired ones back at the end, so each item is looked at once; with three
                    ' items and one expired, two remain.
                    For i As Integer = 1 To CacheItemList.Count
                        Dim removeItem As CacheItem = Nothing
                        If Not CacheItemList.TryTake(removeItem) Then Exit For
                        If removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
                    Next
                End If

                'Try to find cache item with same parameters in our cache
                For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' The loop sees the latest expiry first. A truncated (IsMaxRows) set may be
                    ' missing rows, so it is reused only for exactly the same parameters.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderLineID, PurchaseOrderLineID) Then

                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' A complete set is reused when each ID it was fetched with equals the
                        ' request; an ID it was fetched without accepts any request value, e.g.
                        ' cached LocationID Nothing and request 5 is reused, then ApplyLinq keeps
                        ' only LOCATIONID 5 rows.
                        If cachedItem.DBSearchText = DBSearchText AndAlso
                           (Not cachedItem.LocationID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID)) AndAlso
                           (Not cachedItem.ProductID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID)) AndAlso
                           (Not cachedItem.PurchaseOrderLineID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderLineID, PurchaseOrderLineID)) Then

                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' Cached items always carry MasterData, so Nothing here means no match was found.
                If result.MasterData Is Nothing Then
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary_Search)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary_Search)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary_Search)
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so it reaches the generic
                        ' catch below and Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        'If the number of rows returned is > MaxRows, then we need to flag this
                        'whole set of data as Is MaxRows (meaning that this data set is a subset
                        'of all possible data) 
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = If(result.MaxRows.Value > 0, dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, dt.Clone())
                        End If
                        result.MasterData = dt
                        ' Cached before Finalise, so a fill or open error never leaves an entry in
                        ' CacheItemList.
                        CacheItemList.Add(result)
                        result.Finalise(webUserName, startTicks)
                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise argument positions.
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(webUserName, startTicks, Nothing, ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed result is returned unfiltered, skipping the IsMaxRows handler and
                    ' ApplyLinq.
                    If result.Success = False Then
                        Return result
                    End If
                End If

                ' Fires for both cached and freshly fetched truncated data.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                ' ApplyLinq builds new tables, so the caller never holds the cached item or its
                ' DataTable.
                Return result.ApplyLinq(LocationID, ProductID, PurchaseOrderLineID)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
