' Reads sales order lines through a stored procedure using a per-instance in-memory cache, and
' deletes a single line through another procedure. Get drops expired entries and reuses a live
' cached item whose arguments cover the request. Otherwise it fetches, caps and caches a new item.
' On success it passes the item through ApplyLinq with the caller's own arguments. Delete runs its
' procedure and then calls CacheExpiry.ExpireDeleteRelatedCache whether or not the delete
' succeeded.
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.SalesOrderLine
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine"
	Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing, Optional ByVal SalesOrderLineID As Integer? = Nothing, Optional ByVal HasRequestedOrItemQty As Boolean = False) As CacheItem
		Dim res As CacheItem = New CacheItem(SalesOrderID, SalesOrderLineID, HasRequestedOrItemQty)
		res.ProcName = "usp_GetSalesOrderLine"
		res.RootName = "SalesOrderLine"
		res.RootDisplayName = "SalesOrderLine"
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = System.DateTime.Now

		Try
			' Each item is taken out once and re-added only if its expiry is still in the future,
			' so expired entries are removed.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Latest expiry first. A capped item is reused only when all three arguments match
			' exactly.
			For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				If cachedItem.IsMaxRows Then
					If ExactMatch(cachedItem.SalesOrderID, SalesOrderID) AndAlso ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) AndAlso ExactMatch(cachedItem.HasRequestedOrItemQty, HasRequestedOrItemQty) Then
						res = cachedItem
						Exit For
					End If
				Else
					' An uncapped item whose filter is Nothing accepts any value for that
					' argument, and one whose HasRequestedOrItemQty is False accepts either flag.
					' Example: a cached item with SalesOrderID Nothing, SalesOrderLineID Nothing
					' and False serves a request for SalesOrderID 5, no line and True, while a
					' cached item for SalesOrderID 7 is skipped for it.
					If cachedItem.SalesOrderID IsNot Nothing AndAlso Not ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then Continue For
					If cachedItem.SalesOrderLineID IsNot Nothing AndAlso Not ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then Continue For
					If cachedItem.HasRequestedOrItemQty AndAlso cachedItem.HasRequestedOrItemQty <> HasRequestedOrItemQty Then Continue For
					res = cachedItem
					Exit For
				End If
			Next

			' Only a freshly built item has no MasterData here, since items enter the cache only
			' after it is set.
			If res.MasterData Is Nothing Then
				res.CacheItemID = System.DateTime.Now.Ticks
				res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine)
				res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine)
				res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine)
				Dim conn As New Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As New SqlClient.SqlDataAdapter
				Dim dbDataTbl As New DataTable
				Dim startTicks As Long = System.DateTime.Now.Ticks
				res.Parameters = res.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = res.QueryTimeout, .CommandText = res.ProcName}
					cmd.Parameters.AddRange(res.SQLParameters.ToArray)
					adapter.SelectCommand = cmd

					dbDataTbl.BeginLoadData()
					adapter.Fill(dbDataTbl)
					dbDataTbl.EndLoadData()
					' Example: MaxRows 200 with 250 rows keeps the first 200 and marks the item
					' capped. MaxRows 0 keeps only the columns, since CopyToDataTable throws on an
					' empty sequence.
					If dbDataTbl.Rows.Count > res.MaxRows Then
						res.IsMaxRows = True
						dbDataTbl = If(res.MaxRows > 0, dbDataTbl.AsEnumerable.Take(res.MaxRows).CopyToDataTable, dbDataTbl.Clone())
					End If

					res.MasterData = dbDataTbl
					' Reached only after a successful fill, so failed queries are never cached.
					CacheItemList.Add(res)
					res.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					res.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					res.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					conn?.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try
				' A failed fetch returns here, skipping both the max-rows callback and ApplyLinq.
				If Not res.Success Then Return res
			End If

			If res.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(res)

			' ApplyLinq gets the caller's arguments, not the cached item's, so an item fetched for
			' broader arguments is combined with this request's narrower ones.
			Return res.ApplyLinq(SalesOrderID, SalesOrderLineID, HasRequestedOrItemQty)
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' Opens its own connection and runs the delete procedure with the one ID. Any exception is
	''' caught and handed to Finalise on the returned ProcResult rather than rethrown here.
	''' </summary>
	Public Function Delete(ByVal SalesOrderLineID As Integer?) As Framework.ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = System.DateTime.Now

		Try
			parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

			Dim result As New Framework.ProcResult With {.ProcName = "usp_DeleteSalesOrderLine", .RootName = "SalesOrderLine", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Framework.Connection
			Dim cmd As SqlClient.SqlCommand
			Dim startTicks As Long = System.DateTime.Now.Ticks

			Try

				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSalesOrderLine), .CommandText = result.ProcName}
				cmd.Parameters.AddRange(parameters.ToArray)
				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Runs on success and failure alike, before the connection is closed.
				CacheExpiry.ExpireDeleteRelatedCache()

				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return result
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace
