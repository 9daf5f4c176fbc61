' Serves short-quantity sales order line data through an in-memory cache placed in front of the
' usp_GetSalesOrderLine_ShortQty stored procedure. Each Get call first drops expired cache items.
' It then looks for a live item whose filters cover the request, preferring the one that expires
' last. On a miss it runs the procedure, trims the rows to the configured maximum, caches the item
' and finalises it, and a failed fetch is returned at once. The chosen item is then narrowed to
' the requested IDs by ApplyLinq, while the RENNONOR hourglass hooks bracket the work.
Imports System.Collections.Concurrent

Namespace DAL.Silos.SalesOrderLine_ShortQty
    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance; BlockingCollection allows the purge to take
        ''' and re-add items while other threads read the collection.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property


        ''' <summary>
        ''' The credentials are kept so that Get can open a connection on each cache miss.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            Me.CacheItemList = New BlockingCollection(Of CacheItem)
            Me.CacheName = "SalesOrderLine_ShortQty"
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A null argument leaves that filter unset on the request item; the same arguments serve
        ''' as the cache lookup key and are passed into the item whose SQLParameters feed the
        ''' procedure.
        ''' </summary>
        Public Function [Get](Optional ByVal OrderDateFrom As Date? = Nothing, Optional ByVal OrderDateTo As Date? = Nothing, Optional ByVal AccountManagerUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal StockTypeID As Integer? = Nothing, Optional ByVal FilterOrderStatusID As Integer? = Nothing, Optional ByVal DispatchDateFrom As Date? = Nothing, Optional ByVal DispatchDateTo As Date? = Nothing, Optional ByVal ProducerID As Integer? = Nothing, Optional ByVal ProductCategoryID As Integer? = Nothing, Optional ByVal ProductTypeID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
            Dim result As CacheItem
            ' This request item is replaced by a cached item on a hit, and is kept, filled and
            ' cached on a miss.
            Dim c As CacheItem = New CacheItem(OrderDateFrom, OrderDateTo, AccountManagerUID, ClientID, ProductID, StockTypeID, FilterOrderStatusID, DispatchDateFrom, DispatchDateTo, ProducerID, ProductCategoryID, ProductTypeID, SupplierID) With {
                    .ProcName = "usp_GetSalesOrderLine_ShortQty",
                    .RootName = "SalesOrderLine_ShortQty",
                    .RootDisplayName = "SalesOrderLine_ShortQty"
                }
            Dim webUserName As String = Nothing
            ' Stamped on every call, whether it hits the cache or not.
            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try only makes sure the hourglass is hidden; errors from the purge, the
            ' matching or ApplyLinq still propagate to the caller.
            Try
                'Invalidate cache items set to expire
                For i As Integer = 1 To CacheItemList.Count
                    ' Loops once per item counted at the start. The default queue is first-in
                    ' first-out, so each item is taken from the front and re-added at the back
                    ' only if still live. An expired item is not re-added, and a failed TryTake
                    ' leaves taken as Nothing and skips the add.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'get latest exact cacheitem that hasn't expired
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    Dim match As Boolean = False
                    ' A truncated item holds only the first MaxRows rows, so narrowing it further
                    ' could miss rows; it is reused only when every filter matches exactly.
                    If item.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.OrderDateFrom, OrderDateFrom) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.OrderDateTo, OrderDateTo) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchDateFrom, DispatchDateFrom) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchDateTo, DispatchDateTo) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
                                   Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then

                            match = True
                        End If
                    Else
                        ' A complete item fetched without an ID filter (null on the item) holds
                        ' rows for every value of that ID, so it can serve any request and
                        ' ApplyLinq narrows it later. Dates, order status and supplier must still
                        ' match exactly; for example, an item cached with ClientID null serves a
                        ' request for ClientID 42.
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.OrderDateFrom, OrderDateFrom) AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(item.OrderDateTo, OrderDateTo) AndAlso
            (If(item.AccountManagerUID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID))) AndAlso
                                 (If(item.ClientID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID))) AndAlso
                                 (If(item.ProductID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID))) AndAlso
                                 (If(item.StockTypeID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID))) AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchDateFrom, DispatchDateFrom) AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchDateTo, DispatchDateTo) AndAlso
            (If(item.ProducerID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID))) AndAlso
            (If(item.ProductCategoryID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID))) AndAlso
            (If(item.ProductTypeID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID))) AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            match = True
                        End If
                    End If


                    ' The first match wins, and because the loop runs from the latest expiry that
                    ' is the longest-lived candidate.
                    If match Then
                        c = item
                        Exit For
                    End If
                Next

                ' In this method an item is added to the cache only after its MasterData is set,
                ' so a null MasterData here means nothing matched and c is still the request item.
                If c.MasterData Is Nothing Then
                    ' Ticks give the item its ID; two misses in the same tick would share one ID,
                    ' which CacheExists tolerates.
                    c.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row limit are read per procedure before the
                    ' fetch.
                    c.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ShortQty)
                    c.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ShortQty)
                    c.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ShortQty)

                    Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim da As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    c.Parameters = c.SQLParameters

                    Try
                        'connect to db
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so that the generic catch
                        ' hands it to Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New System.Exception(conn.ConnectionError)
                        End If

                        'get data
                        cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = c.QueryTimeout,
                        .CommandText = c.ProcName
                        }
                        cmd.Parameters.AddRange(c.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd

                        da.BeginLoadData()
                        adapter.Fill(da)
                        da.EndLoadData()

                        Dim fullRowCount As Integer = da.Rows.Count
                        ' A null MaxRows makes this comparison null, which If treats as false, so
                        ' no trimming happens. With MaxRows 500 and 620 rows, IsMaxRows is set and
                        ' the first 500 rows are kept. With MaxRows 0 or less, Clone keeps the
                        ' columns but no rows, because CopyToDataTable throws on an empty
                        ' sequence.
                        If fullRowCount > c.MaxRows Then
                            c.IsMaxRows = True
                            da = If(c.MaxRows.Value > 0, da.AsEnumerable().Take(c.MaxRows.Value).CopyToDataTable, da.Clone())
                        End If
                        c.MasterData = da

                        'finalise
                        CacheItemList.Add(c)
                        c.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors reach Finalise in different arguments.
                        c.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As System.Exception
                        c.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs whether the fetch succeeded or failed, closing and disposing the
                        ' connection and disposing the adapter.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed item is returned without ApplyLinq, and the outer Finally still
                    ' hides the hourglass.
                    If c.Success = False Then
                        Return c
                    End If
                End If

                ' Fires for truncated data whether it came from the cache or from a fresh fetch.
                If c.IsMaxRows = True Then
                    Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(c)
                End If

                ' Only the seven IDs that the loose match may ignore are passed here; the other
                ' filters already matched exactly.
                result = c.ApplyLinq(AccountManagerUID, ClientID, ProductID, StockTypeID, ProducerID, ProductCategoryID, ProductTypeID)
            Finally
                ' Runs on every path, including cache hits where this method never showed the
                ' hourglass.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            Return result
        End Function
    End Class

End Namespace
