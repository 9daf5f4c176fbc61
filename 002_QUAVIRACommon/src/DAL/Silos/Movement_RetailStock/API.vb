' Returns retail stock rows from usp_GetMovement_RetailStock, keeping each fetched DataTable in an
' in-memory cache held by this instance. Get first drops expired entries, then looks for a cached
' entry whose filters can serve the request, trying the latest-expiring ones first. Only when none
' fits does it call the database with the constructor's credentials, cut the table to the
' configured row limit and add the new entry to the cache. The chosen entry is then passed to
' ApplyLinq with the request's filter values and that result is returned. Database failures come
' back as an unsuccessful CacheItem, not as an exception.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_RetailStock
Public Class API
    ' adhoc (Function/Process)
    ' For Stored Procedure

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds the cache entries for every Get on this instance; BlockingCollection makes each Add
    ''' and TryTake thread-safe, and its default queue hands items back in the order they were
    ''' added.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_RetailStock"

    ''' <summary>
    ''' Default indexer, so api(id) tests for an entry with that CacheItemID; Get assigns those IDs
    ''' from Date.Now.Ticks when it fetches.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(c) c.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ' Execute the Get method filtered by all the parameters
    Public Function [Get](
                Optional ByVal DBSearchText As String = Nothing,
                Optional ByVal ColourID As Integer? = Nothing,
                Optional ByVal HasStock As Boolean = False,
                Optional ByVal IsActive As Boolean = False,
                Optional ByVal IsBiodynamic As Boolean = False,
                Optional ByVal IsFineWine As Boolean = False,
                Optional ByVal IsOrganic As Boolean = False,
                Optional ByVal IsSparkling As Boolean = False,
                Optional ByVal ProducerID As Integer? = Nothing,
                Optional ByVal ProductCategoryID As Integer? = Nothing,
                Optional ByVal ProductID As Integer? = Nothing,
                Optional ByVal ProductSubCategoryID As Integer? = Nothing,
                Optional ByVal ProductTagID As Integer? = Nothing,
                Optional ByVal ProductTypeID As Integer? = Nothing,
                Optional ByVal ProductVarietyID As Integer? = Nothing,
                Optional ByVal SearchRegionID As Integer? = Nothing,
                Optional ByVal SupplierID As Integer? = Nothing,
                Optional ByVal Vintage As Integer? = Nothing,
                Optional ByVal IsVegan As Boolean = Nothing,
                Optional ByVal IsVegetarian As Boolean = Nothing,
                Optional ByVal IsAgency As Boolean = Nothing,
                Optional ByVal IsVindies As Boolean = Nothing,
                Optional ByVal IsAgencyOrVindies As Boolean = Nothing,
                Optional ByVal IsNotAgencyAndNotVindies As Boolean = Nothing,
                Optional ByVal MaxProductStrength As Decimal? = Nothing,
                Optional ByVal MinProductStrength As Decimal? = Nothing) As CacheItem
        '
        Dim cachedItem As CacheItem


        ' Check cache
        Dim dbCacheItem As New CacheItem(DBSearchText,
                                          ColourID,
                                          HasStock,
                                          IsActive,
                                          IsBiodynamic,
                                          IsFineWine,
                                          IsOrganic,
                                          IsSparkling,
                                          ProducerID,
                                          ProductCategoryID,
                                          ProductID,
                                          ProductSubCategoryID,
                                          ProductTagID,
                                          ProductTypeID,
                                          ProductVarietyID,
                                          SearchRegionID,
                                          SupplierID,
                                          Vintage,
                                          IsVegan,
                                          IsVegetarian,
                                          IsAgency,
                                          IsVindies,
                                          IsAgencyOrVindies,
                                          IsNotAgencyAndNotVindies,
                                          MaxProductStrength,
                                          MinProductStrength)
        ' Built before the cache search as the fallback: if no cached entry is chosen, this is the
        ' item filled from the database and added to the cache.
        dbCacheItem.ProcName = "usp_GetMovement_RetailStock"
        dbCacheItem.RootName = "Movement_RetailStock"
        dbCacheItem.RootDisplayName = "Movement_RetailStock"
        Dim webUserName As String = Nothing

        ' Update the Last Activity
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Remove all that has expired
            For itemIndex As Integer = 1 To Me.CacheItemList.Count
                ' Expiry sweep: each pass takes one item and puts it back only if it has not
                ' expired, and Count is read once, so every item is checked once. Example: three
                ' items with the middle one expired leaves the first and third, still in that
                ' order. A failed TryTake, such as on an emptied list, is skipped.
                Dim takenCacheItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(takenCacheItem) AndAlso takenCacheItem.ExpiryDateTime > Date.Now Then
                    Me.CacheItemList.Add(takenCacheItem)
                End If
            Next


            ' Find and return the cached one
            For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are visited latest expiry first, so when several fit, the one expiring
                ' last is used. A truncated entry (IsMaxRows) is reused only when every parameter
                ' matches exactly, because its table holds only the first MaxRows rows.
                If cachedItem.IsMaxRows = True Then
                    ' Max Rows was reached with this cached item
                    If ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
                        ExactMatch(cachedItem.ColourID, ColourID) AndAlso
                        ExactMatch(cachedItem.HasStock, HasStock) AndAlso
                        ExactMatch(cachedItem.IsActive, IsActive) AndAlso
                        ExactMatch(cachedItem.IsBiodynamic, IsBiodynamic) AndAlso
                        ExactMatch(cachedItem.IsFineWine, IsFineWine) AndAlso
                        ExactMatch(cachedItem.IsOrganic, IsOrganic) AndAlso
                        ExactMatch(cachedItem.IsSparkling, IsSparkling) AndAlso
                        ExactMatch(cachedItem.ProducerID, ProducerID) AndAlso
                        ExactMatch(cachedItem.ProductCategoryID, ProductCategoryID) AndAlso
                        ExactMatch(cachedItem.ProductID, ProductID) AndAlso
                        ExactMatch(cachedItem.ProductSubCategoryID, ProductSubCategoryID) AndAlso
                        ExactMatch(cachedItem.ProductTagID, ProductTagID) AndAlso
                        ExactMatch(cachedItem.ProductTypeID, ProductTypeID) AndAlso
                        ExactMatch(cachedItem.ProductVarietyID, ProductVarietyID) AndAlso
                        ExactMatch(cachedItem.SearchRegionID, SearchRegionID) AndAlso
                        ExactMatch(cachedItem.SupplierID, SupplierID) AndAlso
                        ExactMatch(cachedItem.Vintage, Vintage) AndAlso
                        ExactMatch(cachedItem.IsVegan, IsVegan) AndAlso
                        ExactMatch(cachedItem.IsVegetarian, IsVegetarian) AndAlso
                        ExactMatch(cachedItem.IsAgency, IsAgency) AndAlso
                        ExactMatch(cachedItem.IsVindies, IsVindies) AndAlso
                        ExactMatch(cachedItem.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso
                        ExactMatch(cachedItem.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso
                        ExactMatch(cachedItem.MaxProductStrength, MaxProductStrength) AndAlso
                        ExactMatch(cachedItem.MinProductStrength, MinProductStrength) Then
                        ' The matched entry replaces the fallback, so the database step below runs
                        ' only if this entry has no MasterData.
                        dbCacheItem = cachedItem
                        Exit For
                    End If
                Else
                    ' A complete entry can serve a narrower request: DBSearchText and the
                    ' parameters not later passed to ApplyLinq (ProductTagID, ProductVarietyID,
                    ' SearchRegionID, SupplierID and both strength limits) must match exactly,
                    ' while the rest only need to agree where the cached entry itself filtered.
                    If cachedItem.DBSearchText <> DBSearchText Then
                        Continue For
                    End If
                    ' A cached entry with no ColourID accepts any requested colour; one with a
                    ' ColourID needs a match. Example: cached Nothing with request 4 is kept;
                    ' cached 2 with request 4 is skipped.
                    If cachedItem.ColourID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ColourID, ColourID) Then
                        Continue For
                    End If
                    ' For flags, only a cached True constrains: it needs a True request, while a
                    ' cached False accepts either. Example: cached HasStock False with request
                    ' True is kept.
                    If cachedItem.HasStock AndAlso
                        cachedItem.HasStock <> HasStock Then
                        Continue For
                    End If
                    If cachedItem.IsActive AndAlso
                        cachedItem.IsActive <> IsActive Then
                        Continue For
                    End If
                    If cachedItem.IsBiodynamic AndAlso
                        cachedItem.IsBiodynamic <> IsBiodynamic Then
                        Continue For
                    End If
                    If cachedItem.IsFineWine AndAlso
                        cachedItem.IsFineWine <> IsFineWine Then
                        Continue For
                    End If
                    If cachedItem.IsOrganic AndAlso
                        cachedItem.IsOrganic <> IsOrganic Then
                        Continue For
                    End If
                    If cachedItem.IsSparkling AndAlso
                        cachedItem.IsSparkling <> IsSparkling Then
                        Continue For
                    End If
                    If cachedItem.ProducerID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ProducerID, ProducerID) Then
                        Continue For
                    End If
                    If cachedItem.ProductCategoryID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ProductCategoryID, ProductCategoryID) Then
                        Continue For
                    End If
                    If cachedItem.ProductID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ProductID, ProductID) Then
                        Continue For
                    End If
                    If cachedItem.ProductSubCategoryID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ProductSubCategoryID, ProductSubCategoryID) Then
                        Continue For
                    End If
                    ' No Nothing shortcut here, unlike the ID checks above, so the outcome rests
                    ' on ExactMatch alone.
                    If Not ExactMatch(cachedItem.ProductTagID, ProductTagID) Then
                        Continue For
                    End If
                    If cachedItem.ProductTypeID IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.ProductTypeID, ProductTypeID) Then
                        Continue For
                    End If
                    If Not ExactMatch(cachedItem.ProductVarietyID, ProductVarietyID) Then
                        Continue For
                    End If
                    If Not ExactMatch(cachedItem.SearchRegionID, SearchRegionID) Then
                        Continue For
                    End If
                    If Not ExactMatch(cachedItem.SupplierID, SupplierID) Then
                        Continue For
                    End If
                    ' Vintage follows the same rule as ColourID: a cached Nothing accepts any
                    ' requested vintage.
                    If cachedItem.Vintage IsNot Nothing AndAlso
                        Not ExactMatch(cachedItem.Vintage, Vintage) Then
                        Continue For
                    End If
                    ' The flags from IsVegan onward follow the same cached-True rule as HasStock.
                    If cachedItem.IsVegan AndAlso
                        cachedItem.IsVegan <> IsVegan Then
                        Continue For
                    End If
                    If cachedItem.IsVegetarian AndAlso
                        cachedItem.IsVegetarian <> IsVegetarian Then
                        Continue For
                    End If
                    If cachedItem.IsAgency AndAlso
                        cachedItem.IsAgency <> IsAgency Then
                        Continue For
                    End If
                    If cachedItem.IsVindies AndAlso
                        cachedItem.IsVindies <> IsVindies Then
                        Continue For
                    End If
                    If cachedItem.IsAgencyOrVindies AndAlso
                        cachedItem.IsAgencyOrVindies <> IsAgencyOrVindies Then
                        Continue For
                    End If
                    If cachedItem.IsNotAgencyAndNotVindies AndAlso
                        cachedItem.IsNotAgencyAndNotVindies <> IsNotAgencyAndNotVindies Then
                        Continue For
                    End If
                    ' The strength limits also go straight to ExactMatch with no Nothing shortcut.
                    If Not ExactMatch(cachedItem.MaxProductStrength, MaxProductStrength) Then
                        Continue For
                    End If
                    If Not ExactMatch(cachedItem.MinProductStrength, MinProductStrength) Then
                        Continue For
                    End If
                    dbCacheItem = cachedItem
                    Exit For
                End If
            Next


            ' Reached when the item chosen above has no MasterData; the fetch below fills
            ' whichever item that is.
            If dbCacheItem.MasterData Is Nothing Then

                ' Either we have no data or cache expired for the required DataTable; 
                ' (re)get the required DataTables from DB, and store them in the cache
                dbCacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are read per procedure from
                ' RENNONOR.DataLayer at fetch time, so a changed setting applies to the next
                ' fetch, not to entries already cached.
                dbCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_RetailStock)
                dbCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_RetailStock)
                dbCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_RetailStock)

                ' Open the database connection
                Dim conn As Connection = New Connection
                ' Create the stored procedure command
                Dim cmd As SqlClient.SqlCommand
                ' Create the stored procedure reader/adapter
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dbData As New Data.DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' Build expected stored procedure parameters list

                dbCacheItem.Parameters = dbCacheItem.SQLParameters

                Try

                    ' Shown only when the database is called; the outer Finally hides it on every
                    ' path, cache hits included.
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If conn.OpenConn(_appDbCredentials.Server,
                            _appDbCredentials.Database,
                            _appDbCredentials.UserName,
                            _appDbCredentials.Password) = False Then
                        ' A failed open becomes an exception, so a Catch records the error and the
                        ' entry is never added to the cache.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Build the stored procedure command
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = dbCacheItem.QueryTimeout, .CommandText = dbCacheItem.ProcName
                    }

                    ' The parameters come from the item's SQLParameters, which reflect the values
                    ' given to the CacheItem constructor.
                    cmd.Parameters.AddRange(dbCacheItem.SQLParameters.ToArray())

                    adapter.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill loads rows; EndLoadData restores them.
                    dbData.BeginLoadData()
                    ' Execute the stored procedure  
                    adapter.Fill(dbData)
                    dbData.EndLoadData()

                    Dim actualRows As Integer = dbData.Rows.Count
                    ' Max rows check
                    If actualRows > dbCacheItem.MaxRows Then
                        dbCacheItem.IsMaxRows = True
                        ' Example: with MaxRows 500 and 520 rows returned, the first 500 are kept
                        ' and IsMaxRows is set; with MaxRows 0 or less, Clone keeps the columns
                        ' but no rows. Exactly MaxRows rows is not flagged.
                        dbData = If(dbCacheItem.MaxRows > 0, dbData.AsEnumerable().Take(dbCacheItem.MaxRows).CopyToDataTable(), dbData.Clone())
                    End If

                    ' Return the table we are specifically interested in
                    dbCacheItem.MasterData = dbData

                    ' Add the new cache item to the directory
                    Me.CacheItemList.Add(dbCacheItem)

                    ' The entry was added to the cache just above; any failure jumps to a Catch
                    ' before that Add, so a failed fetch is never cached and the next call tries
                    ' the database again.
                    dbCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' Process (hide) any SQL Server specific errors
                    dbCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    dbCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch is returned at once, skipping the max-rows handler and ApplyLinq;
                ' the caller sees the error on the item.
                If dbCacheItem.Success = False Then
                    Return dbCacheItem
                End If
            End If

            ' Runs for cache hits too, since IsMaxRows is stored on the entry, so the handler
            ' hears about every truncated result that is served.
            If dbCacheItem.IsMaxRows Then
                QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(dbCacheItem)
            End If

            ' Apply the linq from the search parameters
            cachedItem = dbCacheItem.ApplyLinq(ColourID, HasStock, IsActive, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, Vintage, IsVegan, IsVegetarian, IsAgency, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies)

            ' The caller gets ApplyLinq's result, while the cached entry stays in CacheItemList
            ' for later calls.
            Return cachedItem

        Finally

            ' Stop the processing icon
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function

End Class
End Namespace
