' Runs the usp_GetSalesOrderLine_SalesAnalysis_EMailAddress stored procedure for one set of
' sales-analysis filters and keeps each result in a list owned by the API instance, so a repeat
' call with the same filters reuses earlier rows. Get builds a new CacheItem from its arguments,
' drops expired entries and searches the list for an item whose filters match. Only when nothing
' matches does it open a connection, fill a DataTable, cap it at MaxRows and add the item to the
' list. CacheExists lets callers test for a CacheItemID, and the RENNONOR delegates show and hide
' an hourglass and report truncated results.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_SalesAnalysis_EMailAddress
Public Class API
	''' <summary>
	''' Set once in the constructor and used every time Get opens a connection.
	''' </summary>
	Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
	''' <summary>
	''' Shared by every Get call on this instance. Items are added only after their MasterData has
	''' been filled.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_SalesAnalysis_EMailAddress"
	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Dim _x = Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()
			Return _x > 0
		End Get
	End Property
	''' <summary>
	''' Only stores the credentials; no connection is opened until Get needs data.
	''' </summary>
	Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	''' <summary>
	''' Optional Boolean parameters defaulted to Nothing are simply False, so an omitted flag and an
	''' explicit False give the same cache key and the same query. Nullable IDs, dates and strengths
	''' stay without a value when omitted.
	''' </summary>
	Public Function [Get](
			Optional DateFrom As Date? = Nothing,
			Optional DateTo As Date? = Nothing,
			Optional DBSearchText As String = Nothing,
			Optional AccountManagerUID As Integer? = Nothing,
			Optional ClientID As Integer? = Nothing,
			Optional ClientPriceGroupID As Integer? = Nothing,
			Optional ClientTypeID As Integer? = Nothing,
			Optional ColourID As Integer? = Nothing,
			Optional IsBiodynamic As Boolean = Nothing,
			Optional IsFineWine As Boolean = Nothing,
			Optional IsOrganic As Boolean = Nothing,
			Optional IsSparkling As Boolean = Nothing,
			Optional PaymentMethodID As Integer? = Nothing,
			Optional ProducerID As Integer? = Nothing,
			Optional ProductCategoryID As Integer? = Nothing,
			Optional ProductID As Integer? = Nothing,
			Optional ProductSubCategoryID As Integer? = Nothing,
			Optional ProductTagID As Integer? = Nothing,
			Optional ProductTypeID As Integer? = Nothing,
			Optional RegionID As Integer? = Nothing,
			Optional SaleByUID As Integer? = Nothing,
			Optional StockTypeID As Integer? = Nothing,
			Optional SupplierID As Integer? = Nothing,
			Optional VarietyID As Integer? = Nothing,
			Optional FilterOrderStatusID As Integer? = Nothing,
			Optional FilterSaleLocationID As Integer? = Nothing,
			Optional IsAgency As Boolean = Nothing,
			Optional IsVegan As Boolean = Nothing,
			Optional IsVegetarian As Boolean = Nothing,
			Optional IsVindies As Boolean = Nothing,
			Optional IsAgencyOrVindies As Boolean = Nothing,
			Optional IsNotAgencyAndNotVindies As Boolean = Nothing,
			Optional IsCredit As Boolean = Nothing,
			Optional IsDelivery As Boolean = Nothing,
			Optional IsNotDelivery As Boolean = Nothing,
			Optional DeliveryMethodID As Integer? = Nothing,
			Optional MaxProductStrength As Decimal? = Nothing,
			Optional MinProductStrength As Decimal? = Nothing,
			Optional DispatchLocationID As Integer? = Nothing,
			Optional IsTilburyDispatch As Boolean = Nothing
	) As CacheItem
		' This new item is returned when no cached item matches, and its constructor arguments
		' become the stored procedure's parameters. ProcName supplies the CommandText used below.
		Dim _cacheItem = New CacheItem(
			DateFrom,
			DateTo,
			DBSearchText,
			AccountManagerUID,
			ClientID,
			ClientPriceGroupID,
			ClientTypeID,
			ColourID,
			IsBiodynamic,
			IsFineWine,
			IsOrganic,
			IsSparkling,
			PaymentMethodID,
			ProducerID,
			ProductCategoryID,
			ProductID,
			ProductSubCategoryID,
			ProductTagID,
			ProductTypeID,
			RegionID,
			SaleByUID,
			StockTypeID,
			SupplierID,
			VarietyID,
			FilterOrderStatusID,
			FilterSaleLocationID,
			IsAgency,
			IsVegan,
			IsVegetarian,
			IsVindies,
			IsAgencyOrVindies,
			IsNotAgencyAndNotVindies,
			IsCredit,
			IsDelivery,
			IsNotDelivery,
			DeliveryMethodID,
			MaxProductStrength,
			MinProductStrength,
			DispatchLocationID,
			IsTilburyDispatch
		) With {
			.ProcName = "usp_GetSalesOrderLine_SalesAnalysis_EMailAddress",
			.RootName = "SalesOrderLine_SalesAnalysis_EMailAddress",
			.RootDisplayName = "SalesOrderLine_SalesAnalysis_EMailAddress"}

		' Remains Nothing here and is passed unchanged to every Finalise call.
		Dim webUserName As String = Nothing
		' Stamped on every call, including calls answered from the cache.
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' The For bound is read once, so each item present at the start is taken once and put
			' back only if it has not expired. For example, with three items and one expired,
			' three takes and two adds leave two. The default BlockingCollection is queue-ordered,
			' so items come back in their original order. If TryTake fails, AndAlso stops before
			' taken is read.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Items with the latest expiry are tried first, and the first match ends the search.
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

				' Truncated items are matched with ExactMatch on every filter, including the
				' search text and the Booleans. Complete items use = for those and ExactMatch for
				' the rest.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
					GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso
					GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
					GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) AndAlso
					GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
					GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) AndAlso
					GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) AndAlso
					GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso
					GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
					GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso
					GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso
					GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso
					GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) AndAlso
					GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso
					GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
					GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
					GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
					GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) AndAlso
					GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
					GeneralHelpers.ExactMatch(item.RegionID, RegionID) AndAlso
					GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) AndAlso
					GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) AndAlso
					GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) AndAlso
					GeneralHelpers.ExactMatch(item.VarietyID, VarietyID) AndAlso
					GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) AndAlso
					GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) AndAlso
					GeneralHelpers.ExactMatch(item.IsAgency, IsAgency) AndAlso
					GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso
					GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
					GeneralHelpers.ExactMatch(item.IsVindies, IsVindies) AndAlso
					GeneralHelpers.ExactMatch(item.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso
					GeneralHelpers.ExactMatch(item.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso
					GeneralHelpers.ExactMatch(item.IsCredit, IsCredit) AndAlso
					GeneralHelpers.ExactMatch(item.IsDelivery, IsDelivery) AndAlso
					GeneralHelpers.ExactMatch(item.IsNotDelivery, IsNotDelivery) AndAlso
					GeneralHelpers.ExactMatch(item.DeliveryMethodID, DeliveryMethodID) AndAlso
					GeneralHelpers.ExactMatch(item.MaxProductStrength, MaxProductStrength) AndAlso
					GeneralHelpers.ExactMatch(item.MinProductStrength, MinProductStrength) AndAlso
					GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) AndAlso
					GeneralHelpers.ExactMatch(item.IsTilburyDispatch, IsTilburyDispatch) Then
						' Using the cached item means MasterData is already set, so no query runs
						' below.
						_cacheItem = item
						Exit For
					End If
				Else
					' Each filter that differs skips this item. The checks cover the same fields,
					' in the same order, as the truncated branch above.
					If Not GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
						Continue For
					End If
					If Not item.DBSearchText = DBSearchText Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then
						Continue For
					End If
					If Not item.IsBiodynamic = IsBiodynamic Then
						Continue For
					End If
					If Not item.IsFineWine = IsFineWine Then
						Continue For
					End If
					If Not item.IsOrganic = IsOrganic Then
						Continue For
					End If
					If Not item.IsSparkling = IsSparkling Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.RegionID, RegionID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.VarietyID, VarietyID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.FilterOrderStatusID, FilterOrderStatusID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) Then
						Continue For
					End If
					If Not item.IsAgency = IsAgency Then
						Continue For
					End If
					If Not item.IsVegan = IsVegan Then
						Continue For
					End If
					If Not item.IsVegetarian = IsVegetarian Then
						Continue For
					End If
					If Not item.IsVindies = IsVindies Then
						Continue For
					End If
					If Not item.IsAgencyOrVindies = IsAgencyOrVindies Then
						Continue For
					End If
					If Not item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies Then
						Continue For
					End If
					If Not item.IsCredit = IsCredit Then
						Continue For
					End If
					If Not item.IsDelivery = IsDelivery Then
						Continue For
					End If
					If Not item.IsNotDelivery = IsNotDelivery Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.DeliveryMethodID, DeliveryMethodID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.MaxProductStrength, MaxProductStrength) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.MinProductStrength, MinProductStrength) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) Then
						Continue For
					End If
					If Not item.IsTilburyDispatch = IsTilburyDispatch Then
						Continue For
					End If
					' Every filter passed, so the cached item replaces the new one.
					_cacheItem = item
					Exit For
				End If
			Next

			' Items enter the list only after MasterData is assigned, so this branch runs when the
			' search found no match.
			If _cacheItem.MasterData Is Nothing Then
				' The creation time in ticks becomes the ID that CacheExists looks up. Two items
				' created in the same tick would share an ID.
				_cacheItem.CacheItemID = Date.Now.Ticks
				' Timeout, expiry and row limit are looked up per stored procedure, so changing
				' them needs no change here.
				_cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis_EMailAddress)
				_cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis_EMailAddress)
				_cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SalesAnalysis_EMailAddress)

				Dim conn As New QUAVIRA.Common.DAL.Framework.Connection()
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter()
				Dim _dataTable As New DataTable()
				Dim startTicks As Long = Date.Now.Ticks
				' The parameter list is kept on the item, and SQLParameters is read again when the
				' command is built.
				_cacheItem.Parameters = _cacheItem.SQLParameters

				Try
					' Shown only when a query runs. The outer Finally hides it on every path,
					' including cache hits and the early failure return.
					RENNONOR.ShowDALHourGlass?.Invoke()
					' A failed open becomes an ordinary Exception carrying the connection error,
					' which the general Catch below passes to Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					cmd = New SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = _cacheItem.QueryTimeout,
					.CommandText = _cacheItem.ProcName
				}
					cmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
					adapter.SelectCommand = cmd

					' BeginLoadData suspends notifications, index upkeep and constraints while
					' Fill loads rows. EndLoadData restores them.
					_dataTable.BeginLoadData()
					adapter.Fill(_dataTable)
					_dataTable.EndLoadData()
					Dim _rowCount As Integer = _dataTable.Rows.Count
					' With MaxRows 5000 and 5200 rows returned, IsMaxRows is set and only the
					' first 5000 rows are copied into a new table. A count equal to MaxRows is
					' kept whole.
					If _rowCount > _cacheItem.MaxRows Then
						_cacheItem.IsMaxRows = True
						_dataTable = (From row As DataRow In _dataTable
						Take _cacheItem.MaxRows).CopyToDataTable
					End If
					' MasterData is set before the item is added, which the cache search above
					' depends on.
					_cacheItem.MasterData = _dataTable
					' The item is added before Finalise runs, so a cached result does not depend
					' on what Finalise does.
					CacheItemList.Add(_cacheItem)
					_cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					_cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					_cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs whether the query succeeded or failed, releasing the connection and
					' adapter.
					conn?.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try
				' A failed query returns at once. Its item was never added to the list, so the
				' next call tries the database again.
				If Not _cacheItem.Success Then
					Return _cacheItem
				End If
			End If

			' Runs for both new and cached truncated results, so the handler fires on each call
			' that returns capped data.
			If _cacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)
			End If

			Return _cacheItem

		Finally
			' Pairs with the ShowDALHourGlass call above. The null-conditional Invoke lets either
			' delegate be left unset.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class

Public Class CacheExpiry
End Class
End Namespace
