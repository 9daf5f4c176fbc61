Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_Search

    ''' <summary>
    ''' Serves searches from cached master results and filters them per request, fetching from the
    ''' database only when no cached entry fits.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Includes collection of CacheItems
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Checks collection of CacheItems for existence of CacheItem
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Name of Cache for reporting purposes
        ''' </summary>
        Friend Property CacheName As String = "BondedStockSaleSummary_Search"

        ''' <summary>
        ''' Returns CDO of BondedStockSaleSummary_Search
        ''' </summary>
        ''' <param name="DBSearchText"></param>
        ''' <param name="ClientID"></param>
        ''' <param name="LocationID"></param>
        ''' <param name="ProductID"></param>
        ''' <param name="SalesOrderLineID"></param>
        Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As CacheItem

            ' MasterData stays Nothing unless a cached match is found below. That Nothing is what
            ' triggers the database fetch.
            Dim cacheItem As New CacheItem(DBSearchText, ClientID, LocationID, ProductID, SalesOrderLineID)

            ' Set the API Process Name and Properties and Parameters
            cacheItem.ProcName = "usp_GetBondedStockSaleSummary_Search"
            cacheItem.RootName = "BondedStockSaleSummary_Search"
            cacheItem.RootDisplayName = "BondedStockSaleSummary_Search"

            Dim webUserName As String = Nothing

            ' Update the Last Activity DateTime as user is performing an Activity
            RENNONOR.LastActivityDateTime = DateTime.Now()

            ' Hide runs on every path, including cache hits where Show was never called.
            Try

                ' Remove all expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Check if existing item is in cache list, if not Fetch the data...
                For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                    ' Entries are scanned newest expiry first, and the first fit wins. A capped
                    ' entry holds truncated rows, so it is reused only when every argument matches
                    ' exactly; filtering it locally could miss rows.
                    If item.IsMaxRows Then
                        If item.DBSearchText.ExactMatch(DBSearchText) AndAlso
                            item.ClientID.ExactMatch(ClientID) AndAlso
                            item.LocationID.ExactMatch(LocationID) AndAlso
                            item.ProductID.ExactMatch(ProductID) AndAlso
                            item.SalesOrderLineID.ExactMatch(SalesOrderLineID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        ' In VB string comparison Nothing equals "", so a null search text and an
                        ' empty one share an entry. An uncapped entry fits when each criterion it
                        ' was fetched with equals the request's. Criteria it left null are applied
                        ' later by ApplyLinq; for example, an entry fetched with ClientID 5 serves
                        ' ClientID 5 with ProductID 9.
                        If item.DBSearchText <> DBSearchText Then Continue For
                        If item.ClientID IsNot Nothing AndAlso
                            Not item.ClientID.ExactMatch(ClientID) Then Continue For
                        If item.LocationID IsNot Nothing AndAlso
                            Not item.LocationID.ExactMatch(LocationID) Then Continue For
                        If item.ProductID IsNot Nothing AndAlso
                            Not item.ProductID.ExactMatch(ProductID) Then Continue For
                        If item.SalesOrderLineID IsNot Nothing AndAlso
                            Not item.SalesOrderLineID.ExactMatch(SalesOrderLineID) Then Continue For
                        cacheItem = item
                        Exit For
                    End If
                Next

                ' If there was no suitable cache item then fetch the data and add cacheItem to cache
                If cacheItem.MasterData Is Nothing Then

                    ' Set the Id for the cached item (Ticks of current DateTime)
                    cacheItem.CacheItemID = DateTime.Now.Ticks

                    ' Set the Timeout for the Query
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_Search)

                    ' Set the CacheItem Expiration (Mins)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_Search)

                    ' Set the maximum rows returned by the query
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary_Search)

                    ' Instantiate a new Connection object
                    Dim connection As New Connection

                    ' Declare the Command object
                    Dim cmd As SqlCommand

                    ' Instantiate a new DataAdapter object
                    Dim adapter As New SqlDataAdapter

                    ' Instantiate a new DataTable object
                    Dim dt As New DataTable

                    ' Get the Start DateTime
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' Set the Master DataTable Parameters to the same as the Search Parameters
                    cacheItem.Parameters = cacheItem.SQLParameters

                    ' The item is added to the cache only after Fill succeeds, so a failed fetch
                    ' never becomes a cached entry.
                    Try

                        ' Display the HourGlass Cursor
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open the Connection
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            ' The Connection Error will already have been logged
                            Throw New Exception(connection.ConnectionError)

                        End If

                        ' Instantiate a new Command object and set the CommandTimeout, CommandType, CommandText properties
                        cmd = New SqlCommand With {.Connection = connection.Conn,
                                                        .CommandType = CommandType.StoredProcedure,
                                                        .CommandTimeout = cacheItem.QueryTimeout,
                                                        .CommandText = cacheItem.ProcName}

                        ' The master is fetched with the request's full criteria, which later
                        ' requests may narrow further.
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        ' Set the command into the Adapter
                        adapter.SelectCommand = cmd

                        ' Fetch the Data
                        dt.BeginLoadData()
                        ' BeginLoadData suspends notifications and constraints while rows load.
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        ' Check row count
                        Dim rows = dt.Rows.Count
                        ' Flags only when rows exceed MaxRows; exactly MaxRows rows is not capped.
                        ' For example, with MaxRows 500, 501 rows set the flag and keep the first
                        ' 500 in procedure order.
                        If rows > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = If(cacheItem.MaxRows > 0, (From row In dt).Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        ' Set the fetched data as the Master Data
                        cacheItem.MasterData = dt

                        ' Add the Cache Item to the Cache Item List
                        CacheItemList.Add(cacheItem)

                        ' Finalise the cache item (SUCCESS)
                        cacheItem.Finalise(webUserName, startTicks)

                    Catch ex As SqlException
                        ' Finalise the cache item (FAILURE)
                        cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        ' Finalise the cache item (FAILURE)
                        cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
                    Finally
                        ' Close Connection if open
                        If connection IsNot Nothing Then connection.CloseConn()

                        ' Dispose Connection
                        connection.Dispose()

                        ' Dispose DataAdapter
                        adapter.Dispose()

                    End Try

                    ' Return cacheItem if unsuccessful to avoid going further
                    If Not cacheItem.Success Then
                        ' Returned unfiltered and uncached, so the next call retries the fetch.
                        Return cacheItem
                    End If

                End If

                ' If maxrows is reached in parent cacheItem then inform user of this
                If cacheItem.IsMaxRows Then
                    ' Raised on every call served from a capped entry, cache hits included.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Apply LINQ to cached Data
                Return cacheItem.ApplyLinq(ClientID, LocationID, ProductID, SalesOrderLineID)

            Finally

                ' Remove the Hourglass Cursor
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
