' Returns purchase order lines for delivery check-in from a stored procedure, with an in-memory
' cache of earlier results. Get first drops expired entries, then looks for a cached item that can
' answer the filters. If none matches, it runs the procedure, caps the rows at a configured limit
' and caches the new item. Every path that has data ends in ApplyLinq, which narrows by the four
' ID filters only. The cache rules follow from that: a complete result fetched without an ID
' filter can serve a narrower request, but the dates must always match.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
Public Class API
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "PurchaseOrderLine_DeliveryCheckInList"


  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True. Ids are
      ' tick counts set when a result is first fetched.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

#Region "Constructor"
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Get Data"
  Public Function [Get](Optional DeliveryLocationID As Integer? = Nothing,
                        Optional PurchaseOrderID As Integer? = Nothing,
                        Optional PurchaseOrderNo As Integer? = Nothing,
                        Optional SupplierID As Integer? = Nothing,
                        Optional DeliveryFromDate As DateTime? = Nothing,
                        Optional DeliveryToDate As DateTime? = Nothing) As CacheItem

    'create a new results item definition
    Dim result As New CacheItem(DeliveryLocationID, PurchaseOrderID, PurchaseOrderNo, SupplierID, DeliveryFromDate, DeliveryToDate) With {.ProcName = "usp_GetPurchaseOrderLine_DeliveryCheckInList",
                                                                                                                                          .RootName = "PurchaseOrderLine_DeliveryCheckInList",
                                                                                                                                          .RootDisplayName = "PurchaseOrderLine_DeliveryCheckInList"}

    'reset the Last Activity variable used for logging
    Dim webUserName As String = Nothing : RENNONOR.LastActivityDateTime = System.DateTime.Now

    'show the hourglass
    Try

      'clear any old items from the cache
      For pass As Integer = 1 To CacheItemList.Count
        ' Takes each item once (the For bound is read at loop start) and puts it back only if
        ' unexpired; with three items, one expired, two remain.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(taken)
      Next
      ' Newest expiry first, so when several items match, the most recently fetched one is used.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
        ' A truncated result may lack rows for any other filter, so it is reused only when every
        ' argument matches.
        If item.IsMaxRows Then
          If item.DeliveryLocationID.ExactMatch(DeliveryLocationID) _
AndAlso item.PurchaseOrderID.ExactMatch(PurchaseOrderID) _
AndAlso item.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) _
AndAlso item.SupplierID.ExactMatch(SupplierID) _
AndAlso item.DeliveryFromDate.ExactMatch(DeliveryFromDate) _
AndAlso item.DeliveryToDate.ExactMatch(DeliveryToDate) Then
            result = item
            Exit For
          End If
        Else
          ' A cached Nothing ID means those rows were fetched unfiltered, so any requested value
          ' can be narrowed later by ApplyLinq.
          If item.DeliveryLocationID IsNot Nothing AndAlso Not item.DeliveryLocationID.ExactMatch(DeliveryLocationID) Then Continue For
          If item.PurchaseOrderID IsNot Nothing AndAlso Not item.PurchaseOrderID.ExactMatch(PurchaseOrderID) Then Continue For
          If item.PurchaseOrderNo IsNot Nothing AndAlso Not item.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) Then Continue For
          If item.SupplierID IsNot Nothing AndAlso Not item.SupplierID.ExactMatch(SupplierID) Then Continue For
          ' Dates are not passed to ApplyLinq, so they must match exactly even for complete
          ' results.
          If Not item.DeliveryFromDate.ExactMatch(DeliveryFromDate) Then Continue For
          If Not item.DeliveryToDate.ExactMatch(DeliveryToDate) Then Continue For
          result = item
          Exit For
        End If
      Next
      ' A hit replaced result with a cached item that has data; Nothing here means no cached item
      ' matched.
      If result.MasterData Is Nothing Then

        'if we are still here, then we need to call the stored procedure
        result.CacheItemID = System.DateTime.Now.Ticks
        ' Timeout, expiry and row cap are all read from per-procedure configuration.
        result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryCheckInList)
        result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryCheckInList)
        result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryCheckInList)
        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New System.Data.DataTable
        Dim startTicks As Long = System.DateTime.Now.Ticks
        ' Set before the Try so the result records its parameters even when the call fails.
        result.Parameters = result.SQLParameters
        Try
          ' Shown only on a database trip; the outer Finally hides it on every path.
          RENNONOR.ShowDALHourGlass?.Invoke
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          cmd.Parameters.AddRange(result.SQLParameters.ToArray)
          adapter.SelectCommand = cmd
          ' Suspends notifications and constraint checks while Fill loads the rows.
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          'check if we have more rows than max
          Dim totalRows As Integer = dt.Rows.Count
          ' With MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is set; with
          ' MaxRows 0, Clone keeps the columns with no rows, because CopyToDataTable throws on an
          ' empty sequence.
          If totalRows > result.MaxRows Then
            result.IsMaxRows = True
            dt = If(result.MaxRows > 0, dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable, dt.Clone())
          End If

          'update the result
          result.MasterData = dt

          'add result object to cache
          CacheItemList.Add(result)

          'finalise the result
          result.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlClient.SqlException
          ' The cache Add comes after the fill in the Try, so a failed fetch is never cached.
          result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, exception:=ex)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' Failures return without row-cap handling or ApplyLinq filtering.
        If Not result.Success Then Return result

      End If
      ' Also fires for truncated items served from the cache.
      If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      Return result.ApplyLinq(DeliveryLocationID, PurchaseOrderID, PurchaseOrderNo, SupplierID)

    Finally

      'hide the hourglass
      RENNONOR.HideDALHourGlass?.Invoke

    End Try

  End Function
#End Region

End Class
End Namespace
