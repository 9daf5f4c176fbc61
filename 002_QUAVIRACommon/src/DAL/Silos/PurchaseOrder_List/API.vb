' Serves purchase order list queries through an in-memory cache of earlier results, shared by
' every call on one API instance. Get first drops expired entries, then looks for a cached item
' that can answer the request, trying the latest expiry first. Truncated results need every filter
' to match, while full results may also serve a request that sets certain filters the cached query
' left empty. On a miss, Get runs the stored procedure with the instance's credentials, caps the
' rows at the configured maximum, caches the item and records the outcome through Finalise. Either
' way, the returned item comes from ApplyLinq, which narrows the rows by the request's own filter
' values.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Linq

Namespace DAL.Silos.PurchaseOrder_List

	Public Class API

#Region "Private fields"

		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

		''' <summary>
		''' Shared cache of fetched results: Get adds new items and prunes expired ones, and
		''' CacheExists searches it by ID.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "PurchaseOrder_List"

#End Region

#Region "Constructors"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property

    ''' <summary>
    ''' The arguments form the request key; they become the new item's parameters and are compared
    ''' against each cached item.
    ''' </summary>
    Public Function [Get](
      Optional DeliveryFromDate As Date? = Nothing,
      Optional DeliveryToDate As Date? = Nothing,
      Optional OrderFromDate As Date? = Nothing,
      Optional OrderToDate As Date? = Nothing,
      Optional CurrencyID As Integer? = Nothing,
      Optional DeliveryLocationID As Integer? = Nothing,
      Optional PurchaseByUID As Integer? = Nothing,
      Optional PurchaseOrderNo As Integer? = Nothing,
      Optional SupplierID As Integer? = Nothing,
      Optional FilterOrderStatusID As Integer? = Nothing,
      Optional RelatedSalesOrderNo As Integer? = Nothing,
      Optional RelatedPurchaseOrderNo As Integer? = Nothing,
      Optional RelatedPurchaseOrderLineID As Integer? = Nothing,
      Optional FilterStockTypeID As Integer? = Nothing,
      Optional IsDeliveryCheckIn As Boolean = False) As CacheItem

      Dim CacheItem As New CacheItem(DeliveryFromDate, DeliveryToDate, OrderFromDate, OrderToDate, CurrencyID, DeliveryLocationID, PurchaseByUID, PurchaseOrderNo, SupplierID, FilterOrderStatusID, RelatedSalesOrderNo, RelatedPurchaseOrderNo, RelatedPurchaseOrderLineID, FilterStockTypeID, IsDeliveryCheckIn)
      CacheItem.ProcName = "usp_GetPurchaseOrder_List"
      CacheItem.RootName = "PurchaseOrder_List"
      CacheItem.RootDisplayName = "PurchaseOrder_List"

      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now()
      Try
        ' Remove stale cache records
        Dim RemoveCache As CacheItem
        ' Count is read once, so each item present at the start is taken once; unexpired items go
        ' back in and expired ones are left out. For example, three items with one past its
        ' ExpiryDateTime leave two.
        For i = 1 To Me.CacheItemList.Count
          If Me.CacheItemList.TryTake(RemoveCache) AndAlso RemoveCache.ExpiryDateTime > Date.Now() Then Me.CacheItemList.Add(RemoveCache)
        Next

        ' Search all cache for a potential match
        For Each DescendingCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A truncated result lacks the rows beyond MaxRows, so it only answers a request whose
          ' filters all pass ExactMatch; filtering it further could miss rows it never held.
          If DescendingCacheItem.IsMaxRows Then
            If ExactMatch(DescendingCacheItem.DeliveryFromDate, DeliveryFromDate) _
              AndAlso ExactMatch(DescendingCacheItem.DeliveryToDate, DeliveryToDate) _
              AndAlso ExactMatch(DescendingCacheItem.OrderFromDate, OrderFromDate) _
              AndAlso ExactMatch(DescendingCacheItem.OrderToDate, OrderToDate) _
              AndAlso ExactMatch(DescendingCacheItem.CurrencyID, CurrencyID) _
              AndAlso ExactMatch(DescendingCacheItem.DeliveryLocationID, DeliveryLocationID) _
              AndAlso ExactMatch(DescendingCacheItem.PurchaseByUID, PurchaseByUID) _
              AndAlso ExactMatch(DescendingCacheItem.PurchaseOrderNo, PurchaseOrderNo) _
              AndAlso ExactMatch(DescendingCacheItem.SupplierID, SupplierID) _
              AndAlso ExactMatch(DescendingCacheItem.FilterOrderStatusID, FilterOrderStatusID) _
              AndAlso ExactMatch(DescendingCacheItem.RelatedSalesOrderNo, RelatedSalesOrderNo) _
              AndAlso ExactMatch(DescendingCacheItem.RelatedPurchaseOrderNo, RelatedPurchaseOrderNo) _
              AndAlso ExactMatch(DescendingCacheItem.RelatedPurchaseOrderLineID, RelatedPurchaseOrderLineID) _
              AndAlso ExactMatch(DescendingCacheItem.FilterStockTypeID, FilterStockTypeID) _
              AndAlso ExactMatch(DescendingCacheItem.IsDeliveryCheckIn, IsDeliveryCheckIn) _
              Then
              ' Exact match, use this
              CacheItem = DescendingCacheItem
              Exit For
            End If
          Else
            If Not ExactMatch(DescendingCacheItem.DeliveryFromDate, DeliveryFromDate) Then Continue For
            If Not ExactMatch(DescendingCacheItem.DeliveryToDate, DeliveryToDate) Then Continue For
            If Not ExactMatch(DescendingCacheItem.OrderFromDate, OrderFromDate) Then Continue For
            If Not ExactMatch(DescendingCacheItem.OrderToDate, OrderToDate) Then Continue For
            ' For this field and the others checked the same way, a cached item with no value may
            ' serve a request that sets one, and ApplyLinq then filters it. For example, cached
            ' CurrencyID Nothing and requested 3 is reused and narrowed to 3.
            If DescendingCacheItem.CurrencyID IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.CurrencyID, CurrencyID) Then Continue For
            If DescendingCacheItem.DeliveryLocationID IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.DeliveryLocationID, DeliveryLocationID) Then Continue For
            If DescendingCacheItem.PurchaseByUID IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.PurchaseByUID, PurchaseByUID) Then Continue For
            If DescendingCacheItem.PurchaseOrderNo IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.PurchaseOrderNo, PurchaseOrderNo) Then Continue For
            If DescendingCacheItem.SupplierID IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.SupplierID, SupplierID) Then Continue For
            If Not ExactMatch(DescendingCacheItem.FilterOrderStatusID, FilterOrderStatusID) Then Continue For
            If DescendingCacheItem.RelatedSalesOrderNo IsNot Nothing AndAlso Not ExactMatch(DescendingCacheItem.RelatedSalesOrderNo, RelatedSalesOrderNo) Then Continue For
            If Not ExactMatch(DescendingCacheItem.RelatedPurchaseOrderNo, RelatedPurchaseOrderNo) Then Continue For
            If Not ExactMatch(DescendingCacheItem.RelatedPurchaseOrderLineID, RelatedPurchaseOrderLineID) Then Continue For
            If Not ExactMatch(DescendingCacheItem.FilterStockTypeID, FilterStockTypeID) Then Continue For
            ' A cached item fetched with IsDeliveryCheckIn False is reused for either value; one
            ' fetched with True serves only True requests.
            If DescendingCacheItem.IsDeliveryCheckIn AndAlso Not DescendingCacheItem.IsDeliveryCheckIn = IsDeliveryCheckIn Then Continue For

            ' Structured match, reuse
            CacheItem = DescendingCacheItem
            Exit For
          End If

        Next

        ' MasterData is still Nothing only when no cached item was chosen, so this branch fetches
        ' from the database.
        If CacheItem.MasterData Is Nothing Then
          ' The current time in ticks becomes the ID that CacheExists looks up.
          CacheItem.CacheItemID = Date.Now.Ticks
          CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)
          CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)
          CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_List)

          Dim Connection As New Connection
          Dim SQLCommand As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim MSMasterData As New DataTable
          Dim StartTicks = Date.Now.Ticks

          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(Connection.ConnectionError)
            Else
              ' Defaults
              SQLCommand = New SqlCommand With {
                .Connection = Connection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = CacheItem.QueryTimeout,
                .CommandText = CacheItem.ProcName
              }

              ' Parameters
              SQLCommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

              ' Fill the DataTable with the filtered DBTables(0) data
              adapter.SelectCommand = SQLCommand
              MSMasterData.BeginLoadData()
              adapter.Fill(MSMasterData)
              MSMasterData.EndLoadData()
              Dim DTRowCount = MSMasterData.Rows.Count
              ' With MaxRows 500 and 620 returned rows, the item is marked as truncated and the
              ' first 500 rows are kept. MaxRows 0 keeps an empty schema copy, because
              ' CopyToDataTable throws on an empty sequence.
              If CacheItem.MaxRows IsNot Nothing AndAlso DTRowCount > CacheItem.MaxRows Then
                CacheItem.IsMaxRows = True
                MSMasterData = If(CacheItem.MaxRows.Value > 0, MSMasterData.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable, MSMasterData.Clone())
              End If
              CacheItem.MasterData = MSMasterData

              ' Add the data to the collection
              Me.CacheItemList.Add(CacheItem)
              CacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, Nothing, False)
            End If
          Catch ex As SqlException
            ' SQL errors and other errors go to different Finalise arguments; in both cases the
            ' item is left out of the cache.
            CacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            CacheItem.Finalise(webUserName, StartTicks, Nothing, ex, Nothing, False)
          Finally
            Connection?.CloseConn()
            Connection.Dispose()
            adapter.Dispose()
          End Try

          ' No point continuing
          If Not CacheItem.Success Then Return CacheItem
        End If

        ' The max-rows handler also runs when the truncated item came from the cache.
        If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

        ' Only the seven filters that structured matching let differ are reapplied in memory; the
        ' rest were required to pass ExactMatch against the cached query.
        Return CacheItem.ApplyLinq(CurrencyID, DeliveryLocationID, PurchaseByUID, PurchaseOrderNo, SupplierID, RelatedSalesOrderNo, IsDeliveryCheckIn)
      Finally
        ' Runs on every exit, including cache hits and failed queries.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

#End Region

	End Class

	Public Class CacheExpiry
  End Class

End Namespace
