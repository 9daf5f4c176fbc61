' Serves sales order line trading comparison data from an in-memory cache, and runs a stored
' procedure to load it only when no cached data set can answer the request. Get first drops
' expired items from CacheItemList. It then looks for a live item whose filters cover the request;
' if none is found, it builds a new CacheItem, fills its MasterData from SQL Server, caps it at
' MaxRows and adds it to the list. In both cases the chosen item's ApplyLinq narrows the master
' data to the requested filters, and that item is returned. The RENNONOR hooks show an hourglass
' while a load runs, hide it when Get ends, and are told whenever the data set served was capped.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports System.Data.SqlClient

Namespace DAL.Silos.SalesOrderLine_TradingComparison
''' <summary>
''' Each instance owns its own cache list and the database credentials used to fill it, so two
''' instances never share cached data.
''' </summary>
Public Class API

    ' ======================================================================================================
    ' CONSTRUCTORS
    ' ======================================================================================================

    Public Sub New(appDbCredentials As AppDBCredentials)
        ' The credentials are only stored here; Get reads them only when it has to open a
        ' connection for a new load.
        _appDbCredentials = appDbCredentials
    End Sub

    ' ======================================================================================================
    ' ATTRIBUTES
    ' ======================================================================================================

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A thread-safe collection, because Get takes items out and puts them back while other calls
    ''' may be reading it. An item is added only after its MasterData has been filled.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_TradingComparison"

    ' ======================================================================================================
    ' METHODS
    ' ======================================================================================================

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Every filter is optional. Nullable filters use Nothing for "not filtered". The Boolean
    ''' filters default to False, because Nothing converts to False for a Boolean. The item is
    ''' returned unfiltered when a load fails.
    ''' </summary>
    Public Function [Get](Optional FromDate1 As Date? = Nothing,
                          Optional FromDate2 As Date? = Nothing,
                          Optional ToDate1 As Date? = Nothing,
                          Optional ToDate2 As Date? = Nothing,
                          Optional AccountManagerUID As Integer? = Nothing,
                          Optional ClientID As Integer? = Nothing,
                          Optional ClientTypeID As Integer? = Nothing,
                          Optional IsBiodynamic As Boolean = Nothing,
                          Optional IsFineWine As Boolean = Nothing,
                          Optional IsOrganic As Boolean = Nothing,
                          Optional IsSparkling As Boolean = Nothing,
                          Optional ProductCategoryID As Integer? = Nothing,
                          Optional ProductID As Integer? = Nothing,
                          Optional ProductSubCategoryID As Integer? = Nothing,
                          Optional ProductTagID As Integer? = Nothing,
                          Optional ProductTypeID As Integer? = Nothing,
                          Optional ProducerID As Integer? = Nothing,
                          Optional FilterSaleLocationID As Integer? = Nothing,
                          Optional IsAgency As Boolean = Nothing,
                          Optional IsVegan As Boolean = Nothing,
                          Optional IsVegetarian As Boolean = Nothing,
                          Optional IsVindies As Boolean = Nothing,
                          Optional IsAgencyOrVindies As Boolean = Nothing,
                          Optional IsNotAgencyAndNotVindies As Boolean = Nothing) _
                          As CacheItem
        ' This item is built from the request's filters and becomes the cache entry only if no
        ' existing item can serve the request. Its SQL parameters are derived from these filters.
        Dim Item As New CacheItem(FromDate1,
                                  FromDate2,
                                  ToDate1,
                                  ToDate2,
                                  AccountManagerUID,
                                  ClientID,
                                  ClientTypeID,
                                  IsBiodynamic,
                                  IsFineWine,
                                  IsOrganic,
                                  IsSparkling,
                                  ProductCategoryID,
                                  ProductID,
                                  ProductSubCategoryID,
                                  ProductTagID,
                                  ProductTypeID,
                                  ProducerID,
                                  FilterSaleLocationID,
                                  IsAgency,
                                  IsVegan,
                                  IsVegetarian,
                                  IsVindies,
                                  IsAgencyOrVindies,
                                  IsNotAgencyAndNotVindies)
        ' The stored procedure that the command runs when a new data set has to be loaded.
        Item.ProcName = "usp_GetSalesOrderLine_TradingComparison"
        Item.RootName = "SalesOrderLine_TradingComparison"
        Item.RootDisplayName = "SalesOrderLine_TradingComparison"
        ' This stays Nothing and is passed unchanged to every Finalise call.
        Dim webUserName As String = Nothing
        ' The activity time is recorded on every call, whether or not the cache is hit.
        RENNONOR.LastActivityDateTime = Date.Now

        ' The outer Finally hides the hourglass on every exit, including the early return after a
        ' failed load and any exception raised while searching the cache.
        Try

            ' Remove all the expired cache items
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each pass takes one item and adds it back only
                ' while it is unexpired. Example: three items, one of them expired, gives three
                ' takes and two re-adds. Items added by other threads during the loop may go
                ' unchecked until the next call.
                Dim taken As CacheItem = Nothing
                ' An item whose expiry equals the current time is dropped. A failed TryTake simply
                ' skips that pass.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' If we already own a matching data set, then apply the filters to it and return it immediately.
            For Each ExistingItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Items with the latest expiry are tried first. A capped item lacks the rows
                ' beyond MaxRows, so narrowing it further could miss rows; it is reused only when
                ' all 24 filters match exactly.
                If ExistingItem.IsMaxRows Then
                    If ExistingItem.FromDate1.ExactMatch(FromDate1) AndAlso
                    ExistingItem.FromDate2.ExactMatch(FromDate2) AndAlso
                    ExistingItem.ToDate1.ExactMatch(ToDate1) AndAlso
                    ExistingItem.ToDate2.ExactMatch(ToDate2) AndAlso
                    ExistingItem.AccountManagerUID.ExactMatch(AccountManagerUID) AndAlso
                    ExistingItem.ClientID.ExactMatch(ClientID) AndAlso
                    ExistingItem.ClientTypeID.ExactMatch(ClientTypeID) AndAlso
                    ExistingItem.IsBiodynamic.ExactMatch(IsBiodynamic) AndAlso
                    ExistingItem.IsFineWine.ExactMatch(IsFineWine) AndAlso
                    ExistingItem.IsOrganic.ExactMatch(IsOrganic) AndAlso
                    ExistingItem.IsSparkling.ExactMatch(IsSparkling) AndAlso
                    ExistingItem.ProductCategoryID.ExactMatch(ProductCategoryID) AndAlso
                    ExistingItem.ProductID.ExactMatch(ProductID) AndAlso
                    ExistingItem.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) AndAlso
                    ExistingItem.ProductTagID.ExactMatch(ProductTagID) AndAlso
                    ExistingItem.ProductTypeID.ExactMatch(ProductTypeID) AndAlso
                    ExistingItem.ProducerID.ExactMatch(ProducerID) AndAlso
                    ExistingItem.FilterSaleLocationID.ExactMatch(FilterSaleLocationID) AndAlso
                    ExistingItem.IsAgency.ExactMatch(IsAgency) AndAlso
                    ExistingItem.IsVegan.ExactMatch(IsVegan) AndAlso
                    ExistingItem.IsVegetarian.ExactMatch(IsVegetarian) AndAlso
                    ExistingItem.IsVindies.ExactMatch(IsVindies) AndAlso
                    ExistingItem.IsAgencyOrVindies.ExactMatch(IsAgencyOrVindies) AndAlso
                    ExistingItem.IsNotAgencyAndNotVindies.ExactMatch(IsNotAgencyAndNotVindies) Then
                        ' The cached item replaces the new one. Its MasterData is set, so the
                        ' database load below is skipped.
                        Item = ExistingItem
                        Exit For
                    End If
                Else
                    ' An uncapped item is reused as a superset. The dates, ProductTagID and
                    ' FilterSaleLocationID must match exactly, because ApplyLinq is not given them
                    ' and only the stored procedure applies them. Any other filter matches if the
                    ' cached item left it unset (Nothing or False) or has the same value. Example:
                    ' a cached item with ClientID Nothing and IsOrganic False serves a request for
                    ' ClientID 42 with IsOrganic True, and ApplyLinq then narrows the rows.
                    If ExistingItem.FromDate1.ExactMatch(FromDate1) AndAlso
                    ExistingItem.FromDate2.ExactMatch(FromDate2) AndAlso
                    ExistingItem.ToDate1.ExactMatch(ToDate1) AndAlso
                    ExistingItem.ToDate2.ExactMatch(ToDate2) AndAlso
                    (ExistingItem.AccountManagerUID Is Nothing OrElse
                    ExistingItem.AccountManagerUID.ExactMatch(AccountManagerUID)) AndAlso
                    (ExistingItem.ClientID Is Nothing OrElse
                    ExistingItem.ClientID.ExactMatch(ClientID)) AndAlso
                    (ExistingItem.ClientTypeID Is Nothing OrElse
                    ExistingItem.ClientTypeID.ExactMatch(ClientTypeID)) AndAlso
                    (Not ExistingItem.IsBiodynamic OrElse
                    ExistingItem.IsBiodynamic = IsBiodynamic) AndAlso
                    (Not ExistingItem.IsFineWine OrElse
                    ExistingItem.IsFineWine = IsFineWine) AndAlso
                    (Not ExistingItem.IsOrganic OrElse
                    ExistingItem.IsOrganic = IsOrganic) AndAlso
                    (Not ExistingItem.IsSparkling OrElse
                    ExistingItem.IsSparkling = IsSparkling) AndAlso
                    (ExistingItem.ProductCategoryID Is Nothing OrElse
                    ExistingItem.ProductCategoryID.ExactMatch(ProductCategoryID)) AndAlso
                    (ExistingItem.ProductID Is Nothing OrElse
                    ExistingItem.ProductID.ExactMatch(ProductID)) AndAlso
                    (ExistingItem.ProductSubCategoryID Is Nothing OrElse
                    ExistingItem.ProductSubCategoryID.ExactMatch(ProductSubCategoryID)) AndAlso
                    ExistingItem.ProductTagID.ExactMatch(ProductTagID) AndAlso
                    (ExistingItem.ProductTypeID Is Nothing OrElse
                    ExistingItem.ProductTypeID.ExactMatch(ProductTypeID)) AndAlso
                    (ExistingItem.ProducerID Is Nothing OrElse
                    ExistingItem.ProducerID.ExactMatch(ProducerID)) AndAlso
                    ExistingItem.FilterSaleLocationID.ExactMatch(FilterSaleLocationID) AndAlso
                    (Not ExistingItem.IsAgency OrElse
                    ExistingItem.IsAgency = IsAgency) AndAlso
                    (Not ExistingItem.IsVegan OrElse
                    ExistingItem.IsVegan = IsVegan) AndAlso
                    (Not ExistingItem.IsVegetarian OrElse
                    ExistingItem.IsVegetarian = IsVegetarian) AndAlso
                    (Not ExistingItem.IsVindies OrElse
                    ExistingItem.IsVindies = IsVindies) AndAlso
                    (Not ExistingItem.IsAgencyOrVindies OrElse
                    ExistingItem.IsAgencyOrVindies = IsAgencyOrVindies) AndAlso
                    (Not ExistingItem.IsNotAgencyAndNotVindies OrElse
                    ExistingItem.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies) Then
                        ' The same as the capped case: reusing this item skips the load and goes
                        ' straight to ApplyLinq.
                        Item = ExistingItem
                        Exit For
                    End If
                End If
            Next

            ' Cached items always have MasterData set before they are added, so Nothing here means
            ' no cached item matched.
            If Item.MasterData Is Nothing Then

                ' Enrich with custom cache settings from data layer, or use default settings from API if none found
                Item.CacheItemID = Date.Now.Ticks
                ' All three settings are looked up by the same procedure enum value, which must
                ' stay in step with ProcName.
                Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TradingComparison)
                Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TradingComparison)
                Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TradingComparison)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                ' This is taken before connecting, so Finalise receives the start time of the
                ' whole load.
                Dim startTicks As Long = Date.Now.Ticks

                ' Load the master data set directly into the item object
                '   Normally 'Parameters' is a derived property of CacheItem namely calculated from the filter
                '   properties of CacheItem.  However when there are external parameters, we must pass them
                '   direct to the 'Parameters' property.
                Item.Parameters = Item.SQLParameters

                Try

                    ' The hourglass is shown only when the database is hit. Cache hits skip it,
                    ' yet the outer Finally still calls the hide hook.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' OpenConn reports failure through its return value. The error text is
                    ' rethrown as a plain Exception, which the general Catch passes to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The timeout comes from the per-procedure setting read above rather than from
                    ' a fixed value.
                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                              .CommandType = CommandType.StoredProcedure,
                                              .CommandTimeout = Item.QueryTimeout,
                                              .CommandText = Item.ProcName
                                              }

                    ' Add the parameters to the command object
                    cmd.Parameters.AddRange(Item.SQLParameters.ToArray)

                    ' Retrieve the data into a DataTable
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill adds rows; EndLoadData turns them back on.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' When MaxRows is Nothing, the comparison below yields Nothing, which If
                    ' treats as False, so no cap is applied.
                    Dim rowCount = dt.Rows.Count

                    ' Check to see if the number of retrieved rows exceeds the global limit
                    '  We always keep the full master data in cache regardless of the global limit.
                    '  However when the data is broadcast to the client, the row limit must be enforced.
                    If rowCount > Item.MaxRows Then
                        ' This flag is set only here. It later limits reuse of the item to exact
                        ' filter matches and triggers the capped-data hook.
                        Item.IsMaxRows = True
                        ' The stored table is the truncated one. Example: MaxRows 5000 and 7200
                        ' rows fetched leaves the first 5000 rows and IsMaxRows True. With a
                        ' MaxRows of 0, an empty table with the same columns is kept.
                        dt = If(Item.MaxRows.Value > 0, dt.AsEnumerable.Take(Item.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If

                    ' Store the master data into the cache object
                    Item.MasterData = dt

                    ' Save the cache item
                    CacheItemList.Add(Item)

                    ' Going by the Catch blocks, the fourth Finalise argument carries a general
                    ' exception and the fifth a SqlException; both are Nothing on success.
                    Item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' This Catch must stay above the general one, because SqlException derives
                    ' from Exception and would otherwise never reach it.
                    Item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the load succeeded or threw, so the connection and adapter are
                    ' released before the Success check.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns without filtering. If the failure came before the Add, the
                ' item was never cached.
                If Not Item.Success Then
                    Return Item
                End If

            End If

            ' Called for both cached and freshly loaded capped items, so every request served from
            ' a capped set raises the hook.
            If Item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(Item)

            ' Apply LINQ filters to the master data, store in the data property and return the whole object
            Return Item.ApplyLinq(AccountManagerUID,
                                  ClientID,
                                  ClientTypeID,
                                  IsBiodynamic,
                                  IsFineWine,
                                  IsOrganic,
                                  IsSparkling,
                                  ProductCategoryID,
                                  ProductID,
                                  ProductSubCategoryID,
                                  ProductTypeID,
                                  ProducerID,
                                  IsAgency,
                                  IsVegan,
                                  IsVegetarian,
                                  IsVindies,
                                  IsAgencyOrVindies,
                                  IsNotAgencyAndNotVindies)

        Finally
            ' Hides the hourglass on every path, including cache hits where it was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
