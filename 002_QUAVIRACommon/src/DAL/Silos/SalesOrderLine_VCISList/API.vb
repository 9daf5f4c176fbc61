' Serves sales order line data for one sales order through a stored procedure, keeping the results
' in an in-memory cache owned by each API instance. Get first drops expired entries, then reuses
' the entry that expires latest among those whose SalesOrderID matches exactly. Only when none
' matches does it query the database, cap the rows at the configured maximum and add the table to
' the cache. CacheItem supplies the procedure parameter, Finalise records each fetch's outcome,
' and RENNONOR callbacks let the host show progress and react to capped results.
Namespace DAL.Silos.SalesOrderLine_VCISList
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' BlockingCollection lets concurrent callers add and take entries without extra locking; it is
    ''' created unbounded and grows by one entry per database fetch until entries expire.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrderLine_VCISList"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' taken from DateTime.Now.Ticks when the data is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
        End Get
    End Property
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim bm_OutputCacheItem As New CacheItem(SalesOrderID)
        bm_OutputCacheItem.ProcName = "usp_GetSalesOrderLine_VCISList"
        bm_OutputCacheItem.RootName = "SalesOrderLine_VCISList"
        bm_OutputCacheItem.RootDisplayName = "SalesOrderLine_VCISList"
        Dim webUserName As String = Nothing
        ' Stamped on every call, cache hit or not, before any other work.
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            'Clear expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(taken)
            Next

            'Order by expiry date descending so we get the latest version in the cache
            For Each bm_CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                'Find a suitable cache item for these parameters
                If bm_CacheItem.IsMaxRows Then
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(bm_CacheItem.SalesOrderID, SalesOrderID) Then
                        bm_OutputCacheItem = bm_CacheItem
                        Exit For
                    End If
                Else
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(bm_CacheItem.SalesOrderID, SalesOrderID) Then
                        bm_OutputCacheItem = bm_CacheItem
                        Exit For
                    End If
                End If
            Next

            ' Cached entries always have MasterData, because they are added only after a fill, so
            ' Nothing here means no entry matched and the fresh CacheItem is still in use.
            If bm_OutputCacheItem.MasterData Is Nothing Then
                'No cached data  was found, so go to the database and get some. 
                'Show an hour glass while we do this.
                bm_OutputCacheItem.CacheItemID = DateTime.Now.Ticks
                bm_OutputCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_VCISList)
                bm_OutputCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_VCISList)
                bm_OutputCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_VCISList)
                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim bm_Data As New DataTable
                Dim StartTicks As Long = DateTime.Now.Ticks
                bm_OutputCacheItem.Parameters = bm_OutputCacheItem.SQLParameters
                Try
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a plain Exception, so it reaches the general Catch
                        ' and is passed to Finalise in the exception slot.
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = bm_OutputCacheItem.QueryTimeout,
                        .CommandText = bm_OutputCacheItem.ProcName
                    }

                    cmd.Parameters.AddRange(bm_OutputCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    bm_Data.BeginLoadData()
                    adapter.Fill(bm_Data)
                    bm_Data.EndLoadData()

                    Dim RowCount As Integer = bm_Data.Rows.Count

                    ' MaxRows is nullable; when it is Nothing the comparison yields Nothing and
                    ' all rows are kept. With 1200 rows and MaxRows 1000 the first 1000 are kept;
                    ' with MaxRows 0 an empty clone keeps only the schema, as CopyToDataTable
                    ' cannot take zero rows.
                    If RowCount > bm_OutputCacheItem.MaxRows Then
                        bm_OutputCacheItem.IsMaxRows = True
                        bm_Data = If(bm_OutputCacheItem.MaxRows.Value > 0, bm_Data.AsEnumerable.Take(bm_OutputCacheItem.MaxRows.Value).CopyToDataTable(), bm_Data.Clone())
                    End If
                    bm_OutputCacheItem.MasterData = bm_Data
                    ' Only a fully loaded table reaches the cache; after an exception nothing is
                    ' added, so the next call queries again.
                    CacheItemList.Add(bm_OutputCacheItem)
                    bm_OutputCacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlClient.SqlException
                    bm_OutputCacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    bm_OutputCacheItem.Finalise(webUserName, StartTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' On failure the item returns at once and the max-rows handler is skipped; the
                ' outer Finally still hides the hourglass.
                If Not bm_OutputCacheItem.Success Then Return bm_OutputCacheItem
            End If
            If bm_OutputCacheItem.IsMaxRows Then
                ' Runs for a fresh capped fetch and again each time a capped entry is served from
                ' the cache.
                QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(bm_OutputCacheItem)
            End If
            Return bm_OutputCacheItem
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
