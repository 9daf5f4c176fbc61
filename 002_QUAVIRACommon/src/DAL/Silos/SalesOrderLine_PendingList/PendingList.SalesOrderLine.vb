' Loads pending sales order lines for up to five optional filters through a stored procedure and
' caches each loaded result on the API instance. Get follows the same purge, search, load and
' finalise path as the lookup API. The difference is that an untruncated cached item also serves
' requests where its own filter is unset. On success every return passes through ApplyLinq with
' the requested filters, and the outer Finally hides the hourglass on every exit.
Namespace DAL.Silos.SalesOrderLine_PendingList

  Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_PendingList"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DispatchLocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional StockTypeID As Integer? = Nothing, Optional SaleByUID As Integer? = Nothing, Optional SaleLocationID As Integer? = Nothing) As CacheItem
      Dim result As New CacheItem(DispatchLocationID, ProductID, StockTypeID, SaleByUID, SaleLocationID)
      result.ProcName = "usp_GetSalesOrderLine_PendingList"
      result.RootName = "SalesOrderLine_PendingList"
      result.RootDisplayName = "SalesOrderLine_PendingList"
      Dim webUserName As String = Nothing
      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' Count is read once, so each starting item is taken once and re-added only while its
        ' ExpiryDateTime is later than now.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso DateTime.Compare(taken.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(taken)
        Next

        ' A truncated item must match all five keys exactly, because its rows were cut and cannot
        ' stand in for a different filter set.
        For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cached.IsMaxRows Then
            If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.DispatchLocationID, DispatchLocationID) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.ProductID, ProductID) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.StockTypeID, StockTypeID) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SaleByUID, SaleByUID) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SaleLocationID, SaleLocationID) Then
              result = cached
              Exit For
            End If
          Else
            ' A Nothing key on an untruncated cached item acts as a wildcard. An item with no
            ' ProductID is accepted for any requested ProductID, while one with ProductID set is
            ' kept only when ExactMatch accepts the pair.
            If cached.DispatchLocationID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.DispatchLocationID, DispatchLocationID) Then Continue For
            If cached.ProductID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.ProductID, ProductID) Then Continue For
            If cached.StockTypeID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.StockTypeID, StockTypeID) Then Continue For
            If cached.SaleByUID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SaleByUID, SaleByUID) Then Continue For
            If cached.SaleLocationID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SaleLocationID, SaleLocationID) Then Continue For
            result = cached
            Exit For
          End If
        Next

        ' Cached items always carry MasterData, so Nothing means no usable item was found and
        ' result is the new one.
        If result.MasterData Is Nothing Then
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PendingList)
          result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PendingList)
          result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PendingList)
          Dim conn As New Framework.Connection()
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter()
          Dim table As New DataTable()
          Dim startTicks As Long = DateTime.Now.Ticks
          ' Each read of SQLParameters creates fresh SqlParameter objects, so Parameters and the
          ' command do not share instances.
          result.Parameters = result.SQLParameters
          Try
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            cmd.Parameters.AddRange(result.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()
            ' With MaxRows 200 and 350 rows, the first 200 are kept and IsMaxRows is set. A
            ' Nothing MaxRows leaves the table untouched, and MaxRows 0 yields an empty clone that
            ' keeps the columns.
            If table.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              table = If(result.MaxRows.Value > 0, table.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable(), table.Clone())
            End If
            result.MasterData = table
            CacheItemList.Add(result)
            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' A failed load returns as is, skipping both the max-rows callback and ApplyLinq.
          If Not result.Success Then
            Return result
          End If
        End If

        If result.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        ' The caller gets ApplyLinq's return for the requested filters. This also happens on a
        ' wildcard hit, whose data was loaded under a wider filter set than the one requested.
        Return result.ApplyLinq(DispatchLocationID, ProductID, StockTypeID, SaleByUID, SaleLocationID)
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class

  Public Class CacheExpiry
  End Class

End Namespace
