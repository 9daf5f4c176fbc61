' Serves aged stock report rows from an in-memory cache of stored procedure results, keyed by the
' filter arguments. Get first drops expired items from CacheItemList. It then searches the
' remaining items, latest expiry first, for one whose rows can cover the request. Only when none
' fits does it run the procedure, cap the rows at MaxRows and add the new item to the list. The
' chosen item is then narrowed by ApplyLinq to the caller's exact arguments.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.Product_AgedStockReport
Public Class API
	''' <summary>
	''' Used to open a new connection for each database fetch.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Product_AgedStockReport"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return (From x In CacheItemList Where x.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	''' <summary>
	''' Boolean parameters defaulting to Nothing are False, so an omitted flag cannot be told apart
	''' from an explicit False.
	''' </summary>
	Public Function [Get](
			Optional IsBiodynamic As Boolean = Nothing,
			Optional IsFineWine As Boolean = Nothing,
			Optional IsOrganic As Boolean = Nothing,
			Optional IsSparkling As Boolean = Nothing,
			Optional ProducerID As Integer? = Nothing,
			Optional ProductCategoryID As Integer? = Nothing,
			Optional ProductID As Integer? = Nothing,
			Optional ProductSubCategoryID As Integer? = Nothing,
			Optional ProductTypeID As Integer? = Nothing,
			Optional IsVegan As Boolean = Nothing,
			Optional IsVegetarian As Boolean = Nothing
		) As CacheItem

		' Starts as a new item carrying the request; it is replaced by any matching cached item,
		' and the MasterData check below decides whether a fetch is needed.
		Dim result As New CacheItem(
			IsBiodynamic,
			IsFineWine,
			IsOrganic,
			IsSparkling,
			ProducerID,
			ProductCategoryID,
			ProductID,
			ProductSubCategoryID,
			ProductTypeID,
			IsVegan,
			IsVegetarian
		)
		
		result.ProcName = "usp_GetProduct_AgedStockReport"
		result.RootName = "Product_AgedStockReport"
		result.RootDisplayName = "Product_AgedStockReport"
		' Stays Nothing and is passed as is to every Finalise call.
		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now
		Try

			'Clean the cache for the expired items
			For i As Integer = 1 To CacheItemList.Count
				Dim x As CacheItem = Nothing
				If CacheItemList.TryTake(x) AndAlso x.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(x)
			Next

			'Try and find a cache item that has the master data. This could potentially be a different cache.
			Dim cache As CacheItem
			' When several items fit, the one with the latest expiry is used.
			For Each cache In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

				' A truncated item holds only its first MaxRows rows, so it is reused only when
				' every argument matches exactly; a narrower request could need rows that were cut
				' off.
				If cache.IsMaxRows Then
					If ExactMatch(cache.IsBiodynamic, IsBiodynamic) _
					AndAlso ExactMatch(cache.IsFineWine, IsFineWine) _
					AndAlso ExactMatch(cache.IsOrganic, IsOrganic) _
					AndAlso ExactMatch(cache.IsSparkling, IsSparkling) _
					AndAlso ExactMatch(cache.ProducerID, ProducerID) _
					AndAlso ExactMatch(cache.ProductCategoryID, ProductCategoryID) _
					AndAlso ExactMatch(cache.ProductID, ProductID) _
					AndAlso ExactMatch(cache.ProductSubCategoryID, ProductSubCategoryID) _
					AndAlso ExactMatch(cache.ProductTypeID, ProductTypeID) _
					AndAlso ExactMatch(cache.IsVegan, IsVegan) _
					AndAlso ExactMatch(cache.IsVegetarian, IsVegetarian) _
					Then
						result = cache
						Exit For
					End If

				Else
					' A complete item fits when every filter it was fetched with equals the
					' request, and ApplyLinq narrows the rest later. Example: an item fetched with
					' only ProducerID 5 serves ProducerID 5 with IsOrganic True, but not
					' ProducerID 6.
					If cache.IsBiodynamic _
					AndAlso Not cache.IsBiodynamic = IsBiodynamic _
					Then
						Continue For
					End If
					If cache.IsFineWine _
					AndAlso Not cache.IsFineWine = IsFineWine _
					Then
						Continue For
					End If
					If cache.IsOrganic _
					AndAlso Not cache.IsOrganic = IsOrganic _
					Then
						Continue For
					End If
					If cache.IsSparkling _
					AndAlso Not cache.IsSparkling = IsSparkling _
					Then
						Continue For
					End If
					If cache.ProducerID.HasValue _
					AndAlso Not ExactMatch(cache.ProducerID, ProducerID) _
					Then
						Continue For
					End If
					If cache.ProductCategoryID.HasValue _
					AndAlso Not ExactMatch(cache.ProductCategoryID, ProductCategoryID) _
					Then
						Continue For
					End If
					If cache.ProductID.HasValue _
					AndAlso Not ExactMatch(cache.ProductID, ProductID) _
					Then
						Continue For
					End If
					If cache.ProductSubCategoryID.HasValue _
					AndAlso Not ExactMatch(cache.ProductSubCategoryID, ProductSubCategoryID) _
					Then
						Continue For
					End If
					If cache.ProductTypeID.HasValue _
					AndAlso Not ExactMatch(cache.ProductTypeID, ProductTypeID) _
					Then
						Continue For
					End If
					If cache.IsVegan _
					AndAlso Not cache.IsVegan = IsVegan _
					Then
						Continue For
					End If
					If cache.IsVegetarian _
					AndAlso Not cache.IsVegetarian = IsVegetarian _
					Then
						Continue For
					End If

					' The first item passing every check is used.
					result = cache
					Exit For

				End If

			Next

			'If no cache item has been found, get the data and add a cache item.
			If result.MasterData Is Nothing Then

				' The current time in ticks becomes the ID that the CacheExists indexer looks up.
				result.CacheItemID = DateTime.Now.Ticks
				result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_AgedStockReport)
				result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_AgedStockReport)
				result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_AgedStockReport)

				Dim conn As New Framework.Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Long = DateTime.Now.Ticks

				result.Parameters = result.SQLParameters

				Try
					ShowDALHourGlass?.Invoke()

					' A failed open throws with the connection's error text, which the handlers
					' below pass to Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = result.QueryTimeout,
						.CommandText = result.ProcName
					}
					cmd.Parameters.AddRange(result.SQLParameters.ToArray)

					adapter.SelectCommand = cmd

					dt.BeginLoadData()
					adapter.Fill(dt)
					dt.EndLoadData()
					Dim rowCount As Integer = dt.Rows.Count

					' Example: MaxRows 500 and 620 rows returned keeps the first 500 and sets
					' IsMaxRows; a MaxRows of zero or less keeps only the column layout.
					If rowCount > result.MaxRows Then
						result.IsMaxRows = True
						dt = If(result.MaxRows > 0, dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable, dt.Clone())
					End If
					result.MasterData = dt

					' Only a fill that completes is cached; a failed fill leaves the list
					' unchanged.
					CacheItemList.Add(result)

					result.Finalise(webUserName, startTicks)

				Catch ex As SqlException
					' SQL errors go to Finalise in a different argument position than other
					' exceptions.
					result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					conn?.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try

				' A failed item is returned unfiltered, without the max-rows callback.
				If Not result.Success Then Return result

			End If

			' This fires for truncated cached items too, so every call on such data reports it.
			If result.IsMaxRows Then HandleDALIsMaxRows?.Invoke(result)
			' Filtering uses the full argument set, since a cached item may have been fetched with
			' fewer filters.
			Return result.ApplyLinq(IsBiodynamic,
				IsFineWine,
				IsOrganic,
				IsSparkling,
				ProducerID,
				ProductCategoryID,
				ProductID,
				ProductSubCategoryID,
				ProductTypeID,
				IsVegan,
				IsVegetarian
			)

		Finally
			' This runs on every path, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try


	End Function


End Class
End Namespace
