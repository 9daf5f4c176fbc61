' Serves the purchase order line delivery list through an in-memory cache of CacheItem results
' shared within one API instance. Get first drops expired entries, then either reuses a matching
' entry or runs the stored procedure and caches the new result, truncated to a configured row
' limit. It returns the filtered copy made by ApplyLinq, or the unfiltered item when the fetch did
' not succeed.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_DeliveryList
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' BlockingCollection allows concurrent take and add; with its default queue, items taken and
	''' re-added during the expiry sweep move to the back.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "PurchaseOrderLine_DeliveryList"

	''' <summary>
	''' Does cache exist for specific ID?
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](
	Optional ByVal DeliveryStatusID As Integer? = Nothing,
	Optional ByVal PurchaseOrderID As Integer? = Nothing
		) As CacheItem

		' Starts as an empty item for the requested filters; a matching cached entry replaces it,
		' and MasterData still being Nothing afterwards means a database fetch is needed.
		Dim resultItem As New CacheItem(DeliveryStatusID, PurchaseOrderID)
		resultItem.ProcName = "usp_GetPurchaseOrderLine_DeliveryList"
		resultItem.RootName = "PurchaseOrderLine_DeliveryList"
		resultItem.RootDisplayName = "PurchaseOrderLine_DeliveryList"
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = Now

		Try
			' Remove expired cache items
			Dim expiredItem As CacheItem = Nothing
			' Runs once per item counted at the start, taking each from the front and re-adding it
			' only if not yet expired, so expired items are dropped and live ones are each seen
			' once.
			For itemIndex As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
			Next

			' Look for a matching cache item
			Dim cachedItem As CacheItem
			' Ordered by latest expiry so the freshest match wins. A truncated item (IsMaxRows) is
			' reused only on an exact match of both filters, since its rows may be incomplete. An
			' untruncated item loaded with DeliveryStatusID Nothing is accepted for any requested
			' status, because ApplyLinq narrows it afterwards.
			For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				If cachedItem.IsMaxRows Then
					If GeneralHelpers.ExactMatch(cachedItem.DeliveryStatusID, DeliveryStatusID) AndAlso GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) Then
						resultItem = cachedItem
						Exit For
					End If
				Else
					If (cachedItem.DeliveryStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.DeliveryStatusID, DeliveryStatusID)) _
						AndAlso GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) Then
						resultItem = cachedItem
						Exit For
					End If
				End If
			Next

			If resultItem.MasterData Is Nothing Then
				' Now.Ticks gives the new entry the ID that lookups such as CacheExists search
				' for.
				resultItem.CacheItemID = Now.Ticks
				resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)
				resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)
				resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_DeliveryList)

				Dim connection As New Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dataTable As New DataTable
				Dim startTicks As Long = Now.Ticks
				resultItem.Parameters = resultItem.SQLParameters

				Try
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(connection.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = connection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = resultItem.QueryTimeout,
							.CommandText = resultItem.ProcName
						}
						cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
						adapter.SelectCommand = cmd

						dataTable.BeginLoadData()
						adapter.Fill(dataTable)
						dataTable.EndLoadData()

						' Example: MaxRows 500 with 620 rows returned keeps the first 500 and
						' marks the item. A MaxRows of 0 keeps an empty table with the same
						' columns, as CopyToDataTable cannot take zero rows.
						If dataTable.Rows.Count > resultItem.MaxRows Then
							resultItem.IsMaxRows = True
							dataTable = If(resultItem.MaxRows.Value > 0, dataTable.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable, dataTable.Clone())
						End If

						resultItem.MasterData = dataTable
						' The full, unfiltered table is what gets cached; callers receive a
						' filtered copy from ApplyLinq below.
						CacheItemList.Add(resultItem)
						resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						' Database errors and other errors go to different Finalise arguments; the
						' item's Success is read below to decide what to return.
						resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						resultItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
					End Try
				Finally
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
					adapter.Dispose()
				End Try

				' A failed fetch is returned as is, skipping the row-limit handler and filtering.
				If Not resultItem.Success Then
					Return resultItem
				End If
			End If

			If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

			' Filters only by DeliveryStatusID, since PurchaseOrderID was already matched exactly
			' or sent to the procedure.
			Return resultItem.ApplyLinq(DeliveryStatusID)
		Finally
			' Runs on every return, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class

End Namespace
