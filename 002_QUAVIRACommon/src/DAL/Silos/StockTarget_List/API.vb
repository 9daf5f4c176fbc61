' Serves stock target list queries from an in-memory cache held per API instance, and calls the
' usp_GetStockTarget_List stored procedure only on a miss. Get first drops expired items. It then
' looks for a cached item whose stored filters can answer the request. If none matches, it
' connects with the credentials given to the constructor, fills a DataTable and adds the new item
' to the list. Either way the chosen item goes through ApplyLinq, so callers receive a filtered
' copy rather than the cached item itself.
Namespace DAL.Silos.StockTarget_List
Public Class API
    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance. Items are cycled with TryTake and Add; a
    ''' BlockingCollection is backed by a ConcurrentQueue by default, so this keeps FIFO order.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockTarget_List"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' An argument left as Nothing means no filter on that value. DBSearchText and SupplierID reach
    ''' only the procedure and the cache match, never the row filter in ApplyLinq.
    ''' </summary>
    Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal DefaultStockLocationID As Integer? = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal ProducerID As Integer? = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As Silos.StockTarget_List.CacheItem
        Dim retValue As Silos.StockTarget_List.CacheItem

        'Instantiate a new cache item which will be populated with result data. If matching cache item is found, this will be discarded
        Dim cacheItem As New CacheItem(DBSearchText, DefaultStockLocationID, LocationID, ProducerID, ProductID, SupplierID)
        cacheItem.ProcName = "usp_GetStockTarget_List"
        cacheItem.RootName = "StockTarget_List"
        cacheItem.RootDisplayName = "StockTarget_List"

        Dim webUserName As String = Nothing

        'Update LastActivityDateTime on every data call
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Remove cache items whose lifespan is reached.
            ' Expired items are dropped before the lookup so they can never be returned.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'First, look for cache with MaxRows=True
            For Each ci In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' A truncated result can serve only the identical request, since dropped rows
                ' could belong to any other filter combination.
                If ci.IsMaxRows Then
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.DBSearchText, DBSearchText) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.DefaultStockLocationID, DefaultStockLocationID) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.LocationID, LocationID) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.ProducerID, ProducerID) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.ProductID, ProductID) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.SupplierID, SupplierID) Then
                        cacheItem = ci
                        Exit For
                    End If
                Else
                    ' A full result can serve a narrower request: an empty cached filter matches
                    ' any requested value because ApplyLinq narrows the rows later, so an item
                    ' cached with LocationID Nothing answers LocationID 7. SupplierID must still
                    ' agree exactly.
                    If ci.DBSearchText = DBSearchText _
                     AndAlso (Not ci.DefaultStockLocationID.HasValue OrElse QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.DefaultStockLocationID, DefaultStockLocationID)) _
                     AndAlso (Not ci.LocationID.HasValue OrElse QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.LocationID, LocationID)) _
                     AndAlso (Not ci.ProducerID.HasValue OrElse QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.ProducerID, ProducerID)) _
                     AndAlso (Not ci.ProductID.HasValue OrElse QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.ProductID, ProductID)) _
                     AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(ci.SupplierID, SupplierID) Then
                        cacheitem = ci
                        Exit For
                    End If
                End If
            Next

            'Process cache item
            If cacheitem.MasterData Is Nothing Then
                'No matching cache item found. Run and save to cache a new SP call
                cacheItem.CacheItemID = DateTime.Now.Ticks
                cacheitem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTarget_List)
                cacheitem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTarget_List)
                cacheitem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTarget_List)
                Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                Dim cmd As System.Data.SqlClient.SqlCommand
                Dim adapter As New System.Data.SqlClient.SqlDataAdapter
                Dim dbResults As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' Each read of SQLParameters builds new parameter objects, so Parameters and the
                ' list added to the command are separate instances.
                cacheitem.Parameters = cacheitem.SQLParameters

                Try
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    'Connect to server and populate data
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.[Database], _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Execute stored proc
                    cmd = New System.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheitem.QueryTimeout, .CommandText = cacheItem.ProcName}

                    'Add parameters to SQL command object
                    cmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)

                    'Return results using SQL adaptor
                    adapter.SelectCommand = cmd
                    dbResults.BeginLoadData()
                    adapter.Fill(dbResults)
                    dbResults.EndLoadData()
                    ' If MaxRows is Nothing the comparison yields Nothing, treated as False, so
                    ' nothing is cut. With MaxRows 500 and 730 rows, the first 500 are kept; with
                    ' MaxRows 0 the result is an empty table with the same columns.
                    If dbResults.Rows.Count > cacheitem.MaxRows Then
                        cacheitem.IsMaxRows = True
                        dbResults = If(cacheitem.MaxRows.Value > 0, dbResults.AsEnumerable.Take(cacheitem.MaxRows.Value).CopyToDataTable, dbResults.Clone())
                    End If

                    'Populate cache object
                    cacheitem.MasterData = dbResults

                    'add newly populated item to cache list
                    CacheItemList.Add(cacheitem)

                    'Record successful call  
                    cacheitem.Finalise(webUserName, startTicks)

                Catch ex As System.Data.SqlClient.SqlException
                    'Record SQL error
                    cacheitem.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    'Record other error
                    cacheitem.Finalise(webUserName, startTicks, , ex)
                Finally
                    'Release db object
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failure before the Add leaves the item uncached, so the same request retries
                ' the database; the item is returned without ApplyLinq.
                If Not cacheitem.Success Then
                    Return cacheitem
                End If
            End If

            'Filter cache items with LINQ where required
            If cacheitem.IsMaxRows Then
                QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If
            retValue = cacheitem.ApplyLinq(DefaultStockLocationID, LocationID, ProducerID, ProductID)
        Finally
            ' Runs on the early return and on cache hits too, where the show hook was never
            ' invoked.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        'Return applicable filtered cache item
        Return retValue
    End Function

End Class
End Namespace
