' Serves sales-analysis order lines from an in-memory cache kept per API instance, and runs the
' stored procedure only when no cached result fits the request. Get builds a CacheItem from its
' filters, drops expired entries from CacheItemList, and then looks for a reusable entry, newest
' expiry first. A truncated entry must match every filter, while other entries may be broader on
' the filters that are later passed to ApplyLinq. On a miss, Get reads per-procedure settings,
' fills a DataTable through the procedure, caps it at MaxRows, caches it and records the outcome
' with Finalise. A successful result, fresh or reused, is returned through ApplyLinq; a failed one
' is returned as it is.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_SalesAnalysis
Public Class API
    ''' <summary>
    ''' Connection details are used only when Get finds no reusable cache entry and must run the
    ''' procedure.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Built with the default constructor, so it is backed by a ConcurrentQueue (first in, first
    ''' out), which the expiry pass in Get relies on to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_SalesAnalysis"


    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Every filter is optional, so a call with no arguments asks for the unfiltered set; the
    ''' returned CacheItem carries the data or the failure recorded by Finalise.
    ''' </summary>
    Public Function [Get](
        Optional DateFrom As Date? = Nothing,
        Optional DateTo As Date? = Nothing,
        Optional DBSearchText As String = Nothing,
        Optional AccountManagerUID As Integer? = Nothing,
        Optional ClientID As Integer? = Nothing,
        Optional ClientPriceGroupID As Integer? = Nothing,
        Optional ClientTypeID As Integer? = Nothing,
        Optional ColourID As Integer? = Nothing,
        Optional IsBiodynamic As Boolean = False,
        Optional IsCredit As Boolean = False,
        Optional IsFineWine As Boolean = False,
        Optional IsOrganic As Boolean = False,
        Optional IsSparkling As Boolean = False,
        Optional PaymentMethodID As Integer? = Nothing,
        Optional ProducerID As Integer? = Nothing,
        Optional ProductCategoryID As Integer? = Nothing,
        Optional ProductID As Integer? = Nothing,
        Optional ProductSubCategoryID As Integer? = Nothing,
        Optional ProductTagID As Integer? = Nothing,
        Optional ProductTypeID As Integer? = Nothing,
        Optional RegionID As Integer? = Nothing,
        Optional SaleByUID As Integer? = Nothing,
        Optional StockTypeID As Integer? = Nothing,
        Optional SupplierID As Integer? = Nothing,
        Optional VarietyID As Integer? = Nothing,
        Optional FilterOrderStatusID As Integer? = Nothing,
        Optional FilterSaleLocationID As Integer? = Nothing,
        Optional IsAgency As Boolean = False,
        Optional IsVegan As Boolean = False,
        Optional IsVegetarian As Boolean = False,
        Optional IsVindies As Boolean = False,
        Optional IsAgencyOrVindies As Boolean = False,
        Optional IsNotAgencyAndNotVindies As Boolean = False,
        Optional IsDelivery As Boolean = False,
        Optional IsNotDelivery As Boolean = False,
        Optional DeliveryMethodID As Integer? = Nothing,
        Optional MaxProductStrength As Decimal? = Nothing,
        Optional MinProductStrength As Decimal? = Nothing,
        Optional DispatchLocationID As Integer? = Nothing,
        Optional IsTilburyDispatch As Boolean = False
    ) As CacheItem

        ' This fresh item is the result unless the search below replaces it with a cached one.
        Dim ci As New CacheItem(DateFrom, DateTo, DBSearchText, AccountManagerUID, ClientID, ClientPriceGroupID, ClientTypeID, ColourID, IsBiodynamic, IsCredit, IsFineWine, IsOrganic, IsSparkling, PaymentMethodID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTagID, ProductTypeID, RegionID, SaleByUID, StockTypeID, SupplierID, VarietyID, FilterOrderStatusID, FilterSaleLocationID, IsAgency, IsVegan, IsVegetarian, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsDelivery, IsNotDelivery, DeliveryMethodID, MaxProductStrength, MinProductStrength, DispatchLocationID, IsTilburyDispatch)

        ' The same procedure enum drives the timeout, expiry and row-limit lookups below, so these
        ' three names must stay in step with it.
        ci.ProcName = "usp_GetSalesOrderLine_SalesAnalysis"
        ci.RootName = "SalesOrderLine_SalesAnalysis"
        ci.RootDisplayName = "SalesOrderLine_SalesAnalysis"

        Dim webUserName As String = Nothing

        ' Updated on every call, before any cache work and whether or not the database is reached.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            '  remove expired cache items
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop bound is read once, so with FIFO order each pass dequeues one item and
                ' re-adds it only if its expiry is still in the future; for example, three items
                ' with one expired leave two. If another thread has emptied the queue, TryTake
                ' returns False and the pass does nothing.
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
            Next

            '' see if there is already a cacheitem suitable - could be sub-filtered?
            '  for each cached item (order by expirydate desc - try and re-use the newest one first)
            For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated set lacks the rows beyond MaxRows, so narrowing it would not give
                ' the true answer; it is reused only for an identical request.
                If item.IsMaxRows Then
                    '  if ismaxrows - must match ALL parameters
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsCredit, IsCredit) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.RegionID, RegionID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.VarietyID, VarietyID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsAgency, IsAgency) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsVindies, IsVindies) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsDelivery, IsDelivery) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotDelivery, IsNotDelivery) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryMethodID, DeliveryMethodID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.MaxProductStrength, MaxProductStrength) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.MinProductStrength, MinProductStrength) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsTilburyDispatch, IsTilburyDispatch) Then

                        ' The cached item replaces the fresh one, so its data, settings and
                        ' procedure name are what the rest of Get uses.
                        ci = item
                        Exit For
                    End If
                Else
                    '  if its cached then stop looking & use this one
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then Continue For
                    ' Search text is compared with the VB string operator rather than ExactMatch,
                    ' and any difference rules out reuse.
                    If item.DBSearchText <> DBSearchText Then Continue For
                    ' Relaxed rule: if the cached item was not filtered on this field, any
                    ' requested value is acceptable; if it was, the request must match. For
                    ' example, a cached ClientID of Nothing serves a request for ClientID 42, but
                    ' a cached ClientID of 42 is skipped for a request for 7.
                    If item.AccountManagerUID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) Then Continue For
                    If item.ClientID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                    If item.ClientPriceGroupID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) Then Continue For
                    If item.ClientTypeID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) Then Continue For
                    If item.ColourID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then Continue For
                    ' A flag set on the cached item must also be set in the request, while a
                    ' cached False serves either value; for example, a cached IsOrganic True is
                    ' skipped when IsOrganic is False.
                    If item.IsBiodynamic AndAlso Not item.IsBiodynamic = IsBiodynamic Then Continue For
                    If item.IsCredit AndAlso Not item.IsCredit = IsCredit Then Continue For
                    If item.IsFineWine AndAlso Not item.IsFineWine = IsFineWine Then Continue For
                    If item.IsOrganic AndAlso Not item.IsOrganic = IsOrganic Then Continue For
                    If item.IsSparkling AndAlso Not item.IsSparkling = IsSparkling Then Continue For
                    If item.PaymentMethodID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) Then Continue For
                    If item.ProducerID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then Continue For
                    If item.ProductCategoryID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then Continue For
                    If item.ProductID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then Continue For
                    If item.ProductSubCategoryID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then Continue For
                    ' ProductTagID, RegionID, SupplierID, VarietyID, both status and location
                    ' filters and both strength bounds are not passed to ApplyLinq, so they must
                    ' match exactly.
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) Then Continue For
                    If item.ProductTypeID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.RegionID, RegionID) Then Continue For
                    If item.SaleByUID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) Then Continue For
                    If item.StockTypeID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then Continue For

                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.VarietyID, VarietyID) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) Then Continue For
                    If item.IsAgency AndAlso Not item.IsAgency = IsAgency Then Continue For
                    If item.IsVegan AndAlso Not item.IsVegan = IsVegan Then Continue For
                    If item.IsVegetarian AndAlso Not item.IsVegetarian = IsVegetarian Then Continue For
                    If item.IsVindies AndAlso Not item.IsVindies = IsVindies Then Continue For
                    If item.IsAgencyOrVindies AndAlso Not item.IsAgencyOrVindies = IsAgencyOrVindies Then Continue For
                    If item.IsNotAgencyAndNotVindies AndAlso Not item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies Then Continue For
                    If item.IsDelivery AndAlso Not item.IsDelivery = IsDelivery Then Continue For
                    If item.IsNotDelivery AndAlso Not item.IsNotDelivery = IsNotDelivery Then Continue For
                    If item.DeliveryMethodID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.DeliveryMethodID, DeliveryMethodID) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.MaxProductStrength, MaxProductStrength) Then Continue For
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.MinProductStrength, MinProductStrength) Then Continue For
                    If item.DispatchLocationID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) Then Continue For
                    If item.IsTilburyDispatch AndAlso Not item.IsTilburyDispatch = IsTilburyDispatch Then Continue For

                    ' The first match wins, and because of the ordering above that is the match
                    ' with the latest expiry.
                    ci = item
                    Exit For
                End If
            Next

            ' Items are added to the cache only after MasterData is set, so Nothing here means no
            ' cached item was reused.
            If ci.MasterData Is Nothing Then

                ' The ID comes from the clock's ticks, and it is the value CacheExists looks up.
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are read on every miss, not at
                ' construction, so they follow the current DataLayer settings.
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis)

                Dim conn As New Framework.Connection
                Dim SQLCommand As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                ' The start time is handed to Finalise on every path, both success and failure.
                Dim startTicks As Long = Date.Now.Ticks
                ci.Parameters = ci.SQLParameters
                Try
                    ' The hourglass is shown only when a query runs, but it is hidden in the outer
                    ' Finally on every path.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so that the general Catch below
                    ' records it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' Each stored procedure call uses the timeout read above.
                    SQLCommand = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName
                        }

                    ' These are the same parameters that were stored on the item above.
                    SQLCommand.Parameters.AddRange(ci.SQLParameters.ToArray)

                    adapter.SelectCommand = SQLCommand
                    ' Load mode suspends notifications, index maintenance and constraint checks
                    ' while Fill adds rows, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 5000 and 5200 rows returned, the first 5000 are
                    ' kept and IsMaxRows marks the set for exact-match reuse only. If MaxRows is
                    ' 0, an empty table with the same columns is kept.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = If(ci.MaxRows > 0, dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable, dt.Clone())
                    End If

                    ci.MasterData = dt
                    ' The item is cached before Finalise runs; if the query failed, this line is
                    ' not reached and nothing is cached.
                    Me.CacheItemList.Add(ci)

                    ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException derives from Exception, so this Catch must stay first;
                    ' otherwise the general Catch would take it and the error would go into the
                    ' other Finalise argument.
                    ci.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Closing and disposing run whether the query succeeded or failed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed item is returned without ApplyLinq, and the HandleDALIsMaxRows hook
                ' below is not invoked for it.
                If Not ci.Success Then Return ci
            End If

            ' The hook fires for reused truncated items as well as new ones.
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            ' Only the relaxed-match filters are passed here; the exact-match ones were already
            ' settled by the search or by the query itself.
            Return ci.ApplyLinq(AccountManagerUID, ClientID, ClientPriceGroupID, ClientTypeID, ColourID, IsBiodynamic, IsCredit, IsFineWine, IsOrganic, IsSparkling, PaymentMethodID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, SaleByUID, StockTypeID, IsAgency, IsVegan, IsVegetarian, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsDelivery, IsNotDelivery, DeliveryMethodID, DispatchLocationID, IsTilburyDispatch)

        Finally
            ' This runs on every path, including cache hits and failed queries.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
