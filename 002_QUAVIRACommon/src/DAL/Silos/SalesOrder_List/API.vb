' Runs the sales order list stored procedure with up to eighteen filters and caches each result in
' a list shared by calls on the same API instance. Get purges expired entries, then looks for a
' reusable entry. Capped entries must match every filter. Uncapped entries must match the dates
' and the two Filter IDs exactly, while each other filter must either be unset on the entry or be
' matched. On a miss, Get queries the database, caps the rows, and caches and finalises the item.
' Each successful result is returned through ApplyLinq with the twelve filters that reuse may
' relax.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.SalesOrder_List
Public Class API
Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrder_List"
Default Public ReadOnly Property CacheExists(id As Long) As Boolean
	Get
		' True when at least one cached item has this ID, so a duplicated ID also gives True.
		Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
	End Get
End Property
Public Sub New(ByVal appDbCredentials As AppDBCredentials)
	_appDbCredentials = appDbCredentials
End Sub
Public Function [Get](
		Optional ByVal DispatchFromDate As Date? = Nothing, 
		Optional ByVal DispatchToDate As Date? = Nothing, 
		Optional ByVal OrderFromDate As Date? = Nothing, 
		Optional ByVal OrderToDate As Date? = Nothing, 
		Optional ByVal AccountManagerUID As Integer? = Nothing, 
		Optional ByVal ClientID As Integer? = Nothing, 
		Optional ByVal ClientTypeID As Integer? = Nothing, 
		Optional ByVal IsNotFullyDispatched As Boolean = Nothing, 
		Optional ByVal IsUnPaid As Boolean = Nothing, 
		Optional ByVal PaymentMethodID As Integer? = Nothing, 
		Optional ByVal SaleByUID As Integer? = Nothing, 
		Optional ByVal SalesOrderNo As Integer? = Nothing, 
		Optional ByVal StockTypeID As Integer? = Nothing, 
		Optional ByVal FilterOrderStatusID As Integer? = Nothing, 
		Optional ByVal FilterSaleLocationID As Integer? = Nothing, 
		Optional ByVal IsTilburyDispatch As Boolean = Nothing, 
		Optional ByVal WooCommerceNo As Integer? = Nothing, 
		Optional ByVal ClientPORef As String = Nothing) As CacheItem
	' Carries every requested filter; this new item is used only when no cached entry can be
	' reused.
	Dim DALCache As CacheItem = New CacheItem(DispatchFromDate, DispatchToDate, OrderFromDate, OrderToDate, AccountManagerUID, ClientID, ClientTypeID, IsNotFullyDispatched, IsUnPaid, PaymentMethodID, SaleByUID, SalesOrderNo, StockTypeID, FilterOrderStatusID, FilterSaleLocationID, IsTilburyDispatch, WooCommerceNo, ClientPORef)
	DALCache.ProcName = "usp_GetSalesOrder_List"
	DALCache.RootName = "SalesOrder_List"
	DALCache.RootDisplayName = "SalesOrder_List"
	Dim webUserName As String = Nothing
	RENNONOR.LastActivityDateTime = System.DateTime.Now
	Try
		' Each entry is taken once from the queue-ordered collection and re-added only if
		' unexpired, so expired entries are dropped before matching.
		For i As Integer = 1 To CacheItemList.Count
			Dim taken As CacheItem = Nothing
			If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(taken)
		Next
		' Latest expiry first, so the freshest reusable entry wins.
		For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
			' A capped entry holds only part of its rows, so a narrower request could miss rows it
			' needs; every filter must therefore match exactly.
			If item.IsMaxRows Then
				If GeneralHelpers.ExactMatch(item.DispatchFromDate, DispatchFromDate) AndAlso GeneralHelpers.ExactMatch(item.DispatchToDate, DispatchToDate) AndAlso GeneralHelpers.ExactMatch(item.OrderFromDate, OrderFromDate) AndAlso GeneralHelpers.ExactMatch(item.OrderToDate, OrderToDate) AndAlso GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) AndAlso GeneralHelpers.ExactMatch(item.IsNotFullyDispatched, IsNotFullyDispatched) AndAlso GeneralHelpers.ExactMatch(item.IsUnPaid, IsUnPaid) AndAlso GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) AndAlso GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) AndAlso GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) AndAlso GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) AndAlso GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) AndAlso GeneralHelpers.ExactMatch(item.IsTilburyDispatch, IsTilburyDispatch) AndAlso GeneralHelpers.ExactMatch(item.WooCommerceNo, WooCommerceNo) AndAlso GeneralHelpers.ExactMatch(item.ClientPORef, ClientPORef) Then
					DALCache = item
					Exit For
				End If
			ElseIf GeneralHelpers.ExactMatch(item.DispatchFromDate, DispatchFromDate) AndAlso GeneralHelpers.ExactMatch(item.DispatchToDate, DispatchToDate) AndAlso GeneralHelpers.ExactMatch(item.OrderFromDate, OrderFromDate) AndAlso GeneralHelpers.ExactMatch(item.OrderToDate, OrderToDate) AndAlso (Not item.AccountManagerUID.HasValue OrElse GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID)) AndAlso (Not item.ClientID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso (Not item.ClientTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID)) AndAlso (Not item.IsNotFullyDispatched OrElse (item.IsNotFullyDispatched = IsNotFullyDispatched)) AndAlso (Not item.IsUnPaid OrElse (item.IsUnPaid = IsUnPaid)) AndAlso (Not item.PaymentMethodID.HasValue OrElse GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID)) AndAlso (Not item.SaleByUID.HasValue OrElse GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID)) AndAlso (Not item.SalesOrderNo.HasValue OrElse GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo)) AndAlso (Not item.StockTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID)) AndAlso GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) AndAlso (Not item.IsTilburyDispatch OrElse (item.IsTilburyDispatch = IsTilburyDispatch)) AndAlso (Not item.WooCommerceNo.HasValue OrElse GeneralHelpers.ExactMatch(item.WooCommerceNo, WooCommerceNo)) AndAlso (item.ClientPORef Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientPORef, ClientPORef)) Then
				' An uncapped entry holds all rows for its own filters, so an entry with a filter
				' unset can serve a request that sets it. For example, a cached ClientID of
				' Nothing accepts a request for ClientID 42. A cached False boolean accepts any
				' request, but a cached True needs True. When the entry has a value set, reuse
				' depends on ExactMatch.
				DALCache = item
				Exit For
			End If
		Next
		' Nothing here only when no entry was reused.
		If DALCache.MasterData Is Nothing Then
			DALCache.CacheItemID = System.DateTime.Now.Ticks
			DALCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
			DALCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
			DALCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
			Dim conn As Connection = New Connection
			Dim cmd As SqlCommand
			Dim adapter As New SqlDataAdapter
			Dim DT As New DataTable
			Dim startTicks As Long = DateTime.Now.Ticks
			DALCache.Parameters = DALCache.SQLParameters
			Try
				RENNONOR.ShowDALHourGlass?.Invoke()
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = DALCache.QueryTimeout, .CommandText = DALCache.ProcName}
					cmd.Parameters.AddRange(DALCache.SQLParameters.ToArray)
					adapter.SelectCommand = cmd
					DT.BeginLoadData()
					adapter.Fill(DT)
					DT.EndLoadData()
					Dim rowCount As Integer = DT.Rows.Count
					' A Nothing MaxRows makes this comparison Nothing and skips capping. For
					' example, MaxRows 200 with 350 rows keeps the first 200 and sets IsMaxRows.
					If rowCount > DALCache.MaxRows Then
						DALCache.IsMaxRows = True
						' Clone is used for a zero cap because CopyToDataTable throws on an empty
						' sequence.
						DT = If(DALCache.MaxRows.Value > 0, DT.AsEnumerable.Take(DALCache.MaxRows.Value).CopyToDataTable, DT.Clone())
					End If
					DALCache.MasterData = DT
					' Only a fill that did not throw reaches this line, so failed queries are
					' never cached.
					CacheItemList.Add(DALCache)
					DALCache.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
			Catch sqlEx As SqlException
				DALCache.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
			Catch ex As Exception
				DALCache.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
				adapter.Dispose()
			End Try
			' A failed item returns here, skipping the max-rows hook and ApplyLinq.
			If Not DALCache.Success Then Return DALCache
		End If
		' Raised for capped data whether it came from the cache or from the database.
		If DALCache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(DALCache)
		' ApplyLinq receives exactly the twelve filters that the uncapped reuse rule lets differ;
		' the dates and the two Filter IDs are not passed, since any reused entry already matched
		' them exactly.
		Return DALCache.ApplyLinq(AccountManagerUID, ClientID, ClientTypeID, IsNotFullyDispatched, IsUnPaid, PaymentMethodID, SaleByUID, SalesOrderNo, StockTypeID, IsTilburyDispatch, WooCommerceNo, ClientPORef)
	Finally
		' Hides the hourglass on every exit, including cache hits where it was never shown.
		RENNONOR.HideDALHourGlass?.Invoke()
	End Try
End Function
End Class
End Namespace
