' Serves product search results from an in-memory cache held by each API instance, and falls back
' to a stored procedure when no cached entry can serve the request. Get first drops expired
' entries from the BlockingCollection, then scans what is left, latest expiry first: a capped
' entry must match every argument, while an uncapped one need only agree with the criteria it was
' built with. On a miss it fills a new entry from SQL Server, caps it at the configured row count
' and adds it to the collection. Whether the entry is a hit or freshly filled, its ApplyLinq
' result is returned, and the hide-hourglass callback runs on every exit.
Imports System.Collections.Concurrent

Namespace DAL.Silos.Product_Search
    Public Class API
        ''' <summary>
        ''' Used for every database fill in Get and passed to OpenConn on each miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by all Get calls on this instance; nothing removes entries except the
        ''' expiry pass at the start of Get, so stale entries remain until the next call.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) =
                   New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Product_Search"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Linear scan over the whole collection; IDs are the DateTime.Now.Ticks value
                ' taken when an entry was filled.
                Return CacheItemList.Where(
                   Function(item) item.CacheItemID = id) _
                       .Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Boolean parameters defaulting to Nothing become False, so an omitted flag cannot be told
        ''' apart from an explicit False; the nullable Integer parameters do keep Nothing as no
        ''' filter.
        ''' </summary>
        Public Function [Get](
            Optional DBSearchText As String = Nothing,
            Optional IsActive As Boolean = Nothing,
            Optional ProductID As Integer? = Nothing,
            Optional Vintage As Integer? = Nothing,
            Optional ColourID As Integer? = Nothing,
            Optional IsBiodynamic As Boolean = Nothing,
            Optional IsFineWine As Boolean = Nothing,
            Optional IsOrganic As Boolean = Nothing,
            Optional IsSparkling As Boolean = Nothing,
            Optional ProducerID As Integer? = Nothing,
            Optional ProductCategoryID As Integer? = Nothing,
            Optional ProductSubCategoryID As Integer? = Nothing,
            Optional ProductTypeID As Integer? = Nothing,
            Optional RegionID As Integer? = Nothing,
            Optional ProductTagID As Integer? = Nothing,
            Optional ProductVarietyID As Integer? = Nothing,
            Optional IsVegan As Boolean = Nothing,
            Optional IsVegetarian As Boolean = Nothing,
            Optional IsAgency As Boolean = Nothing,
            Optional IsVindies As Boolean = Nothing
        ) As CacheItem
            ' Built on every call as the candidate for a miss; a cache hit replaces it with the
            ' stored entry.
            Dim NewCacheItem As New CacheItem(
                   DBSearchText,
                   IsActive,
                   ProductID,
                   Vintage,
                   ColourID,
                   IsBiodynamic,
                   IsFineWine,
                   IsOrganic,
                   IsSparkling,
                   ProducerID,
                   ProductCategoryID,
                   ProductSubCategoryID,
                   ProductTypeID,
                   RegionID,
                   ProductTagID,
                   ProductVarietyID,
                   IsVegan,
                   IsVegetarian,
                   IsAgency,
                   IsVindies
               )
            NewCacheItem.ProcName = "usp_GetProduct_Search"
            NewCacheItem.RootName = "Product_Search"
            NewCacheItem.RootDisplayName = "Product_Search"
            ' Stays Nothing in this method and is passed to Finalise for every fill outcome.
            Dim webUserName As String = Nothing

            ' Updated at the start of every call, whether it is a cache hit or a database fill.
            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                'remove expired cache items
                For TakeCount As Integer = 1 To CacheItemList.Count
                    Dim TakenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(TakenItem) AndAlso
                       TakenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(TakenItem)
                Next

                'get latest unexpired cache item
                For Each CachedItem As CacheItem In CacheItemList _
                       .OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A capped entry holds only part of its result, so it can serve only a request
                    ' identical in every argument.
                    If CachedItem.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.DBSearchText, DBSearchText) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsActive, IsActive) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductID, ProductID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.Vintage, Vintage) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ColourID, ColourID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsBiodynamic, IsBiodynamic) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsFineWine, IsFineWine) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsOrganic, IsOrganic) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsSparkling, IsSparkling) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProducerID, ProducerID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductCategoryID, ProductCategoryID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductSubCategoryID, ProductSubCategoryID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductTypeID, ProductTypeID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.RegionID, RegionID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductTagID, ProductTagID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductVarietyID, ProductVarietyID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsVegan, IsVegan) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsVegetarian, IsVegetarian) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsAgency, IsAgency) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.IsVindies, IsVindies) Then
                            NewCacheItem = CachedItem
                            Exit For
                        End If
                    Else
                        ' An uncapped entry holds every row for its own criteria and can serve any
                        ' request at least as narrow. VB string <> treats Nothing and "" as equal.
                        If CachedItem.DBSearchText <> DBSearchText Then Continue For
                        ' A cached False flag accepts either request value, because ApplyLinq
                        ' filters later; a cached True flag must match exactly. E.g. cached
                        ' IsOrganic False with a request for True is reused and then narrowed.
                        If CachedItem.IsActive AndAlso CachedItem.IsActive <> IsActive Then Continue For
                        ' A cached Nothing ID accepts any requested value; a cached value must
                        ' match the request.
                        If CachedItem.ProductID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductID, ProductID) Then Continue For
                        If CachedItem.Vintage IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.Vintage, Vintage) Then Continue For
                        If CachedItem.ColourID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ColourID, ColourID) Then Continue For
                        If CachedItem.IsBiodynamic AndAlso CachedItem.IsBiodynamic <> IsBiodynamic Then Continue For
                        If CachedItem.IsFineWine AndAlso CachedItem.IsFineWine <> IsFineWine Then Continue For
                        If CachedItem.IsOrganic AndAlso CachedItem.IsOrganic <> IsOrganic Then Continue For
                        If CachedItem.IsSparkling AndAlso CachedItem.IsSparkling <> IsSparkling Then Continue For
                        If CachedItem.ProducerID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProducerID, ProducerID) Then Continue For
                        If CachedItem.ProductCategoryID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductCategoryID, ProductCategoryID) Then Continue For
                        If CachedItem.ProductSubCategoryID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductSubCategoryID, ProductSubCategoryID) Then Continue For
                        If CachedItem.ProductTypeID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductTypeID, ProductTypeID) Then Continue For
                        If CachedItem.RegionID IsNot Nothing AndAlso
                           Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.RegionID, RegionID) Then Continue For
                        ' Tag and variety always need an exact match because they are not passed
                        ' to ApplyLinq, so a cached set could not be narrowed on them afterwards.
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductTagID, ProductTagID) Then Continue For
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(CachedItem.ProductVarietyID, ProductVarietyID) Then Continue For
                        If CachedItem.IsVegan AndAlso CachedItem.IsVegan <> IsVegan Then Continue For
                        If CachedItem.IsVegetarian AndAlso CachedItem.IsVegetarian <> IsVegetarian Then Continue For
                        If CachedItem.IsAgency AndAlso CachedItem.IsAgency <> IsAgency Then Continue For
                        If CachedItem.IsVindies AndAlso CachedItem.IsVindies <> IsVindies Then Continue For
                        NewCacheItem = CachedItem
                        Exit For
                    End If
                Next

                ' Only entries with MasterData are ever added to the list, so Nothing here means
                ' no cached entry was chosen.
                If NewCacheItem.MasterData Is Nothing Then
                    'if no (or expired) cache item data then go to DB for data
                    ' put cache item into list
                    ' asign new data
                    NewCacheItem.CacheItemID = DateTime.Now.Ticks

                    ' Timeout, expiry and row cap are all read for this procedure before the fill.
                    NewCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_Search)
                    NewCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_Search)
                    NewCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_Search)

                    Dim Conn As New Framework.Connection
                    Dim Cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim DataTable As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' Records the parameter list on the entry before the command is built from the
                    ' same SQLParameters.
                    NewCacheItem.Parameters = NewCacheItem.SQLParameters
                    Try
                        ' The hourglass is shown only on the database path, and only if a handler
                        ' is set.
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as a general Exception and reaches the Catch
                        ' below, which hands it to Finalise.
                        If Not Conn.OpenConn(_appDbCredentials.Server,
                                             _appDbCredentials.Database,
                                             _appDbCredentials.UserName,
                                             _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If
                        Cmd = New SqlClient.SqlCommand With {
                                .Connection = Conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = NewCacheItem.QueryTimeout,
                                .CommandText = NewCacheItem.ProcName
                            }
                        Cmd.Parameters.AddRange(NewCacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = Cmd
                        ' Suspends notifications and constraint checks while Fill loads rows, then
                        ' restores them.
                        DataTable.BeginLoadData()
                        adapter.Fill(DataTable)
                        DataTable.EndLoadData()

                        Dim RecCount As Integer = DataTable.Rows.Count
                        ' All rows are fetched and then only the first MaxRows are kept. For
                        ' example, with MaxRows 500 and 620 rows returned, 500 are kept and
                        ' IsMaxRows is True. If MaxRows is Nothing the comparison is not True, so
                        ' no cap applies. A MaxRows of 0 with any rows keeps an empty table with the
                        ' same columns.
                        If RecCount > NewCacheItem.MaxRows Then
                            NewCacheItem.IsMaxRows = True
                            DataTable = If(NewCacheItem.MaxRows.Value > 0,
                                DataTable.AsEnumerable.
                                    Take(NewCacheItem.MaxRows.Value).
                                    CopyToDataTable, DataTable.Clone())
                        End If

                        NewCacheItem.MasterData = DataTable
                        ' Added to the cache only after a fill without exceptions, so failed
                        ' queries are retried on the next call.
                        CacheItemList.Add(NewCacheItem)
                        NewCacheItem.Finalise(webUserName, startTicks)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other exceptions are passed to Finalise in different
                        ' argument positions.
                        NewCacheItem.Finalise(webUserName, startTicks, , , ex)

                    Catch ex As Exception
                        NewCacheItem.Finalise(webUserName, startTicks, , ex)

                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released even when Fill throws.
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' An unsuccessful entry is returned as is, without ApplyLinq or the max-rows
                    ' callback.
                    If Not NewCacheItem.Success Then Return NewCacheItem
                End If

                ' Fires for capped results both on a fresh fill and on a cache hit.
                If NewCacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(NewCacheItem)
                ' Filters the entry's data by the request's flags and IDs; DBSearchText,
                ' ProductTagID and ProductVarietyID are not passed, so only the cache-match rules
                ' above enforce them.
                Return NewCacheItem.ApplyLinq(
                   IsActive,
                   ProductID,
                   Vintage,
                   ColourID,
                   IsBiodynamic,
                   IsFineWine,
                   IsOrganic,
                   IsSparkling,
                   ProducerID,
                   ProductCategoryID,
                   ProductSubCategoryID,
                   ProductTypeID,
                   RegionID,
                   IsVegan,
                   IsVegetarian,
                   IsAgency,
                   IsVindies
               )
            Finally
                ' Runs on every exit, including cache hits where the show callback was never
                ' invoked.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class
End Namespace
