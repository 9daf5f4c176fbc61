' Serves purchase order line analysis rows from an in-memory cache, calling a stored procedure
' only when no live cached item can answer the request. Get drops expired items and searches the
' rest. On a miss it fills a DataTable, trims it to a configured row cap and adds it to the shared
' collection. Successful calls end in CacheItem.ApplyLinq, which filters the chosen item's rows by
' the request's values and returns a separate copy.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_AnalysisList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared across Get calls on this instance; an item enters only after a successful fill and is
    ''' dropped only when a later Get finds it expired.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrderLine_AnalysisList"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. Ids come
    ''' from DateTime.Now.Ticks at load time.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                Optional ByVal PurchaseOrderNo As Integer? = Nothing,
                Optional ByVal ProductID As Integer? = Nothing,
                Optional ByVal OrderStatusID As Integer? = Nothing,
                Optional ByVal ProducerID As Integer? = Nothing
                         ) As CacheItem

        Dim cacheItemInstance As New CacheItem(PurchaseOrderNo,ProductID,OrderStatusID,ProducerID) With {.ProcName = "usp_GetPurchaseOrderLine_AnalysisList", .RootName = "PurchaseOrderLine_AnalysisList", .RootDisplayName = "PurchaseOrderLine_AnalysisList"}
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try


            Dim expiryCheckTime = DateTime.Now
            ' Count is read once, so the pass takes that many items and puts back only those
            ' expiring after expiryCheckTime; with the collection's default FIFO order each
            ' original item is seen once.
            For takeCount = 1 To CacheItemList.Count
                Dim itemCache As CacheItem = Nothing
                If CacheItemList.TryTake(itemCache) AndAlso itemCache.ExpiryDateTime > expiryCheckTime Then
                    CacheItemList.Add(itemCache)
                End If
            Next

            ' The item expiring last is tried first, and the first acceptable one wins.
            For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)

                    ' A truncated item holds only part of its result, so it may serve only a
                    ' request whose four filters all pass ExactMatch against its own.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso
                       GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                       GeneralHelpers.ExactMatch(item.OrderStatusID, OrderStatusID) AndAlso
                       GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then

                            cacheItemInstance = item
                            Exit For
                        End If

                    Else
                        ' A complete item whose filter is Nothing covers any value there, since
                        ' ApplyLinq narrows rows later: an item loaded with only ProductID 5
                        ' answers PurchaseOrderNo 10 with ProductID 5.
                        If item.PurchaseOrderNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then Continue For
                        If item.ProductID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then Continue For
                        If item.OrderStatusID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.OrderStatusID, OrderStatusID) Then Continue For
                        If item.ProducerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then Continue For

                        cacheItemInstance = item
                        Exit For
                    End If
                Next

            ' MasterData is still Nothing only when no cached item matched, since items are added
            ' after MasterData is set.
            If cacheItemInstance.MasterData Is Nothing Then

                cacheItemInstance.CacheItemID = DateTime.Now.Ticks
                cacheItemInstance.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_AnalysisList)
                cacheItemInstance.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_AnalysisList)
                cacheItemInstance.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_AnalysisList)



                    Dim conn as new connection()

                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTicks = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on every read, so the set kept
                    ' in Parameters and the set added to the command below are separate instances.
                    cacheItemInstance.Parameters = cacheItemInstance.SQLParameters

            'open conn 
                    Try
                        ' The hourglass is shown only on a database load, but the outer Finally
                        ' hides it on every call.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server,
                                                  _appDbCredentials.Database,
                                                 _appDbCredentials.UserName,
                                                     _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemInstance.QueryTimeout}
                        cmd.CommandText = cacheItemInstance.ProcName
                        cmd.Parameters.AddRange(cacheItemInstance.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount = dt.Rows.Count

                        ' MaxRows is nullable; with no value the comparison yields Nothing and
                        ' nothing is trimmed. With MaxRows 500 and 730 rows, the first 500 are
                        ' kept and IsMaxRows is set; with MaxRows 0 the table becomes an empty
                        ' clone with the same columns.
                        If rowCount > cacheItemInstance.MaxRows Then
                            cacheItemInstance.IsMaxRows = True
                            dt = If(cacheItemInstance.MaxRows.Value > 0, dt.AsEnumerable.Take(cacheItemInstance.MaxRows.Value).CopyToDataTable, dt.Clone())
                        End If

                        cacheItemInstance.MasterData = dt

                        ' Only a filled, possibly trimmed, item reaches the cache; a failed load
                        ' is never added.
                        CacheItemList.Add(cacheItemInstance)

                        cacheItemInstance.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        cacheItemInstance.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItemInstance.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose
                        adapter.Dispose
                    End Try

                    ' A failed item returns unfiltered and uncached, skipping the max-rows handler
                    ' and ApplyLinq.
                    If Not cacheItemInstance.Success Then
                        Return cacheItemInstance
                    End If
                End If

                If cacheItemInstance.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemInstance)
                End If

                ' The caller receives a new CacheItem with its own table, carrying the request's
                ' filters rather than those of the cached item.
                Return cacheItemInstance.ApplyLinq(PurchaseOrderNo,ProductID,OrderStatusID,ProducerID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

    End Function
End Class
End Namespace
