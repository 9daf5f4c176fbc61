' Serves SalesOrderLine_Search stored-procedure results through an in-memory cache held per API
' instance. Get first drops expired items, then looks for a cached item whose parameters can
' answer the request. Only on a miss does it open a connection, fill a DataTable, cap it at the
' configured row limit and store it. Either way a successful result goes through the cached item's
' ApplyLinq, which returns a new item with its own table, so callers never hold the cached table
' itself.
Namespace DAL.Silos.SalesOrderLine_Search
    Public Class API
        ''' <summary>
        ''' Server, database and login for every query this instance runs; set once in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by all calls on this instance; Get rebuilds it on each call to drop expired
        ''' items, and BlockingCollection lets concurrent callers TryTake and Add without extra
        ''' locking.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_Search"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Returns a new CacheItem made by ApplyLinq on a cache hit or successful query, or the
        ''' unstored searchItem itself when the query fails.
        ''' </summary>
        Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional StockTypeID As Integer? = Nothing) As CacheItem

            ' Starts as the request and is swapped for a cached item on a match, so MasterData
            ' still being Nothing afterwards means a miss.
            Dim searchItem As New CacheItem(DBSearchText, ClientID, SalesOrderLineID, StockTypeID)
            searchItem.ProcName = "usp_GetSalesOrderLine_Search"
            searchItem.RootName = "SalesOrderLine_Search"
            searchItem.RootDisplayName = "SalesOrderLine_Search"
            Dim webUserName$ = Nothing

            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Count is read once, so each item present at the start is taken once and re-added
                ' at the back only if it has not expired; with 3 items of which 1 expired, 3 takes
                ' and 2 adds leave 2.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several cached items fit, the most recently stored
                ' one is reused.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated result lacks rows beyond the limit, so it can answer only the
                    ' exact same parameters, never a narrower or different request.
                    If cachedItem.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.StockTypeID, StockTypeID) Then
                            searchItem = cachedItem
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        ' For a complete result the search text must match, and an ID filter must
                        ' match only where the cached item had one; a cached Nothing ID means all
                        ' values were loaded, so a cached ClientID of Nothing can serve a request
                        ' for ClientID 5.
                        If cachedItem.DBSearchText <> DBSearchText Then Continue For

                        If cachedItem.ClientID IsNot Nothing AndAlso
                            Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then Continue For

                        If cachedItem.SalesOrderLineID IsNot Nothing AndAlso
                            Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then Continue For

                        If cachedItem.StockTypeID IsNot Nothing AndAlso
                            Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.StockTypeID, StockTypeID) Then Continue For

                        searchItem = cachedItem
                        Exit For
                    End If
                Next

                If searchItem.MasterData Is Nothing Then

                    ' Tick count of the current time gives each newly stored item an ID that
                    ' CacheExists can look up.
                    searchItem.CacheItemID = DateTime.Now.Ticks
                    searchItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Search)
                    searchItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Search)
                    searchItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Search)

                    Dim connection As New DAL.Framework.Connection
                    Dim dap As New Data.SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim startTicks = DateTime.Now.Ticks

                    searchItem.Parameters = searchItem.SQLParameters

                    Try
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so the generic Catch hands the
                        ' connection error to Finalise like any other failure.
                        If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)

                        Dim dbCmd = New Data.SqlClient.SqlCommand With {
                                            .Connection = connection.Conn,
                                            .CommandType = Data.CommandType.StoredProcedure,
                                            .CommandTimeout = searchItem.QueryTimeout,
                                            .CommandText = searchItem.ProcName
                                            }

                        dbCmd.Parameters.AddRange(searchItem.SQLParameters.ToArray)

                        dap.SelectCommand = dbCmd

                        dataTable.BeginLoadData()
                        dap.Fill(dataTable)
                        dataTable.EndLoadData()

                        Dim recordCount = dataTable.Rows.Count

                        ' MaxRows Nothing means no limit; with MaxRows 100 and 150 rows returned,
                        ' IsMaxRows is set and only the first 100 rows are kept.
                        If searchItem.MaxRows IsNot Nothing Then
                            If recordCount > searchItem.MaxRows Then
                                searchItem.IsMaxRows = True
                                ' With MaxRows 0, Take would give no rows and CopyToDataTable
                                ' would throw, so Clone keeps the columns with no rows.
                                dataTable = If(searchItem.MaxRows > 0, dataTable.AsEnumerable.Take(searchItem.MaxRows).CopyToDataTable, dataTable.Clone())
                            End If
                        End If

                        searchItem.MasterData = dataTable

                        ' Stored only after the fill succeeds; any exception above skips this, so
                        ' failed queries never enter the cache.
                        CacheItemList.Add(searchItem)
                        searchItem.Finalise(webUserName, startTicks)

                    Catch ex As Data.SqlClient.SqlException
                        searchItem.Finalise(webUserName, startTicks, , , ex)
                    Catch ex As Exception
                        searchItem.Finalise(webUserName, startTicks, , ex)
                    Finally
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        dap.Dispose()
                    End Try
                    '---
                    If searchItem.Success = False Then
                        ' A failed item is returned as it is, skipping the max-rows hook and
                        ' ApplyLinq.
                        Return searchItem
                    End If
                    '---
                End If

                If searchItem.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(searchItem)
                End If

                ' Gives back a new item carrying the caller's IDs and a new DataTable, so changes
                ' by the caller do not alter the cached MasterData.
                Return searchItem.ApplyLinq(ClientID, SalesOrderLineID, StockTypeID)

            Finally
                ' Runs on every exit, including cache hits and errors, although the hourglass is
                ' shown only before a query.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
