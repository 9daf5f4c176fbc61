' Serves the sales order status list from a stored procedure that takes no parameters, caching the
' result in memory per API instance. Get discards expired entries, then returns whichever
' remaining entry expires latest, since any entry fits a parameterless query. Only when the cache
' is empty does it query the database, cap the rows at the configured maximum and store the table.
' Finalise records each fetch's outcome, and RENNONOR callbacks show and hide the hourglass and
' report capped results.
Namespace DAL.Silos.SalesOrderStatus
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrderStatus"
    ''' <summary>
    ''' True when any cached entry carries this ID; IDs are set from DateTime.Now.Ticks at fetch
    ''' time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
        End Get
    End Property
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get]() As CacheItem
        Dim bm_OutputCacheItem As New CacheItem
        bm_OutputCacheItem.ProcName = "usp_GetSalesOrderStatus"
        bm_OutputCacheItem.RootName = "SalesOrderStatus"
        bm_OutputCacheItem.RootDisplayName = "SalesOrderStatus"
        Dim webUserName As String = Nothing
        ' Stamped on every call, cache hit or not.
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
                bm_OutputCacheItem = bm_CacheItem
                Exit For
            Next

            ' Nothing means the cache was empty after the sweep, because entries are added only
            ' after a successful fill.
            If bm_OutputCacheItem.MasterData Is Nothing Then
                'No cached data  was found, so go to the database and get some. 
                'Show an hour glass while we do this.
                bm_OutputCacheItem.CacheItemID = DateTime.Now.Ticks
                bm_OutputCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)
                bm_OutputCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)
                bm_OutputCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderStatus)
                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim bm_Data As New DataTable
                Dim StartTicks As Long = DateTime.Now.Ticks
                bm_OutputCacheItem.Parameters = bm_OutputCacheItem.SQLParameters
                Try
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a plain Exception handled by the general Catch.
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

                    ' A Nothing MaxRows keeps every row; with 50 rows and MaxRows 20 the first 20
                    ' stay, and MaxRows 0 leaves an empty table with the schema.
                    If RowCount > bm_OutputCacheItem.MaxRows Then
                        bm_OutputCacheItem.IsMaxRows = True
                        bm_Data = If(bm_OutputCacheItem.MaxRows.Value > 0, bm_Data.AsEnumerable.Take(bm_OutputCacheItem.MaxRows.Value).CopyToDataTable(), bm_Data.Clone())
                    End If
                    bm_OutputCacheItem.MasterData = bm_Data
                    ' Added only after a complete fill, so a failed fetch leaves the cache
                    ' unchanged.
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
                ' A failed fetch returns at once without the max-rows handler.
                If Not bm_OutputCacheItem.Success Then Return bm_OutputCacheItem
            End If
            If bm_OutputCacheItem.IsMaxRows Then
                ' Also fires when a capped entry is served from the cache.
                QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(bm_OutputCacheItem)
            End If
            Return bm_OutputCacheItem
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
