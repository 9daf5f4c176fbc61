Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSummary

  Partial Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Returns the bonded stock summary for the given purchase order and product
    ''' </summary>
    Public Function [Get](Optional ByVal PurchaseOrderID As Integer? = Nothing, Optional ByVal ProductID As Integer? = Nothing) As CacheItem

      ' This fresh item is the fallback. It is replaced when a cached item matches, and it has no
      ' MasterData until the database fills it.
      Dim _cacheItem As New CacheItem(PurchaseOrderID, ProductID)
      With _cacheItem
        .ProcName = "usp_GetBondedStockSummary"
        .RootName = "BondedStockSummary"
        .RootDisplayName = "BondedStockSummary"
      End With
      Dim webUserName As String = Nothing

      ' Activity time is updated on cache hits too, not only on database loads.
      RENNONOR.LastActivityDateTime = Date.Now
      Try

        ' clean out any expired cache items
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' Latest expiry first, so the most recently loaded entry wins when several match.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

          ' A truncated result is reused only for the exact same filters. A cut-off set may lack
          ' rows that a narrower request needs.
          If item.IsMaxRows Then
            If item.PurchaseOrderID.ExactMatch(PurchaseOrderID) AndAlso item.ProductID.ExactMatch(ProductID) Then
              _cacheItem = item
              Exit For
            End If
          Else
            ' first filter by our main filters - if they don't match then skip to the next item from the cache ...
            If Not item.PurchaseOrderID.ExactMatch(PurchaseOrderID) Then Continue For
            ' caching note - "all" overrights a specific element
            If item.ProductID.HasValue AndAlso Not item.ProductID.ExactMatch(ProductID) Then Continue For

            ' get cache item ...
            _cacheItem = item

            ' exit loop
            Exit For

          End If


        Next

        ' No MasterData means no cache hit, so load from the database.
        If _cacheItem.MasterData Is Nothing Then

          ' Ticks serve as the ID. Two loads in the same tick would share one, which CacheExists
          ' then reports as False.
          _cacheItem.CacheItemID = System.DateTime.Now.Ticks
          ' Timeout, expiry and row limit are all looked up with the same key.
          _cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSummary)
          _cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSummary)
          _cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSummary)

          ' OK so no cache item available _ CREATE it by calling DB !

          Dim conn As New Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          'just the once!
          _cacheItem.Parameters = _cacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand()
            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = _cacheItem.QueryTimeout
              .CommandText = _cacheItem.ProcName
            End With

            cmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)

            adapter.SelectCommand = cmd
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' does result contain MaxRows or more Rows than specified ?
            Dim rowCount As Integer = dt.Rows.Count
            ' Only a result above the limit is flagged. With MaxRows 500, 501 rows sets IsMaxRows
            ' and keeps the first 500; exactly 500 rows is not flagged.
            If rowCount > _cacheItem.MaxRows Then
              _cacheItem.IsMaxRows = True
              dt = If(_cacheItem.MaxRows > 0, dt.AsEnumerable.Take(_cacheItem.MaxRows).CopyToDataTable, dt.Clone())
            End If

            ' set the masterdata property of the cacheitem which also caches it for future use
            _cacheItem.MasterData = dt

            ' cache the item
            CacheItemList.Add(_cacheItem)

            _cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            ' On failure the item is never added to the cache, so the next call queries the
            ' database again.
            _cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            _cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs on every path, so the connection is closed even when Fill throws.
            conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load is returned unfiltered, with its error recorded.
          If Not _cacheItem.Success Then
            Return _cacheItem
          End If

        End If

        ' recordset contains maxrows or more rows than specified  - raise custom event here to display message.
        If _cacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)
        End If

        ' Callers get a new item with its own table, never the cached DataTable itself.
        Return _cacheItem.ApplyLinq(ProductID)

      Finally
        ' The outer Finally hides the hourglass on cache hits too, even though it is shown only on
        ' the database path.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function


  End Class

End Namespace
