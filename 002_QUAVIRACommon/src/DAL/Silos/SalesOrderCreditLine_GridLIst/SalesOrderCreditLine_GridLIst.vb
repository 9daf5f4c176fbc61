' Fetches the credit lines of one sales order through a stored procedure and keeps each result in
' an in-memory cache held by the API instance. Get drops expired entries, reuses a live entry with
' the same SalesOrderID, and only on a miss fills, caps and caches a new CacheItem. CacheExists
' reports whether an item with a given CacheItemID is still held.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.SalesOrderCreditLine_GridLIst
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderCreditLine_GridLIst"

	Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem
		Dim res As CacheItem = New CacheItem(SalesOrderID)
		res.ProcName = "usp_GetSalesOrderCreditLine_GridLIst"
		res.RootName = "SalesOrderCreditLine_GridLIst"
		res.RootDisplayName = "SalesOrderCreditLine_GridLIst"
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = System.DateTime.Now

		Try
			' Takes each item out once and puts it back only if it has not yet expired, so expired
			' entries are dropped. If another thread empties the list first, TryTake returns False
			' and nothing is put back.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Latest expiry first, so the most recently fetched match wins. Both branches need a
			' matching SalesOrderID, so a capped item is reused the same way as a full one.
			For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				If cachedItem.IsMaxRows Then
					If ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
						res = cachedItem
						Exit For
					End If
				Else
					If Not ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then Continue For
					res = cachedItem
					Exit For
				End If
			Next

			' Cached items always have MasterData, because they are added only after it is set, so
			' only a freshly built item reaches here.
			If res.MasterData Is Nothing Then
				' The tick count becomes the ID that CacheExists looks for.
				res.CacheItemID = System.DateTime.Now.Ticks
				res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderCreditLine_GridLIst)
				res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderCreditLine_GridLIst)
				res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderCreditLine_GridLIst)
				Dim conn As New Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As New SqlClient.SqlDataAdapter
				Dim dbDataTbl As New DataTable
				Dim startTicks As Long = System.DateTime.Now.Ticks
				' SQLParameters builds a new list on every read, so the list kept in Parameters
				' and the one given to the command are separate.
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
					' Example: MaxRows 500 with 620 rows keeps the first 500 and marks the item
					' capped. With MaxRows 0, any row trips the cap, and Clone keeps only the
					' columns because CopyToDataTable throws on an empty sequence.
					If dbDataTbl.Rows.Count > res.MaxRows Then
						res.IsMaxRows = True
						dbDataTbl = If(res.MaxRows > 0, dbDataTbl.AsEnumerable.Take(res.MaxRows).CopyToDataTable, dbDataTbl.Clone())
					End If

					res.MasterData = dbDataTbl
					' Reached only after a successful fill, so a failed query is never cached.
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
				' A failed query returns here without the max-rows callback.
				If Not res.Success Then Return res
			End If

			' Also fires when a capped item comes from the cache.
			If res.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(res)

			Return res
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property SalesOrderID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			Return parameters
		End Get
	End Property

	''' <summary>
	''' A further new list with the same parameters as SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(SalesOrderID As Integer?)
		Me.SalesOrderID = SalesOrderID
	End Sub
End Class

''' <summary>
''' Each field holds its own name as text, so code can refer to these names through symbols instead
''' of literals.
''' </summary>
Public Module Fields
	Public CREDITITEMPRICE As String = "CREDITITEMPRICE"
	Public CREDITITEMQTY As String = "CREDITITEMQTY"
	Public CREDITLINEPRICEEXCVAT As String = "CREDITLINEPRICEEXCVAT"
	Public CREDITLINEPRICEINCVAT As String = "CREDITLINEPRICEINCVAT"
	Public CREDITLINEPRICEVAT As String = "CREDITLINEPRICEVAT"
	Public CREDITTYPENAME As String = "CREDITTYPENAME"
	Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
	Public SALESORDERCREDITLINEID As String = "SALESORDERCREDITLINEID"
	Public SALESORDERID As String = "SALESORDERID"
	Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
	Public SHORTNOTES As String = "SHORTNOTES"
End Module
End Namespace
