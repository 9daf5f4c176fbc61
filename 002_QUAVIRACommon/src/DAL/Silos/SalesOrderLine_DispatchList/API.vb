' Reads the dispatch-list lines of a sales order through usp_GetSalesOrderLine_DispatchList and
' keeps each result in memory, so repeated requests for the same SalesOrderID avoid a database
' call. API.Get drops expired items from the shared CacheItemList, then reuses a matching item, or
' else builds a CacheItem whose SQLParameters supply the procedure's single argument, fills a
' DataTable, caps it at MaxRows and stores it. The timeout, expiry minutes and row cap all come
' from RENNONOR.DataLayer for this procedure.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_DispatchList
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared by every Get on this instance; an item stays until a later Get finds its
	''' ExpiryDateTime has passed, and an item whose load failed is never added.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_DispatchList"
	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#Region " Get "

	Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

		' Search for cache item...
		Dim cacheitem As New CacheItem(SalesOrderID)
		cacheitem.ProcName = "usp_GetSalesOrderLine_DispatchList"
		cacheitem.RootName = "SalesOrderLine_DispatchList"
		cacheitem.RootDisplayName = "SalesOrderLine_DispatchList"
		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Remove outdated...
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				' Each pass takes one item and re-adds it only if its expiry is still in the
				' future, over the count read at the start; with the collection's default first-in
				' first-out order, each item is checked once. If another thread took the item
				' first, TryTake fails and that pass does nothing.
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

			' Look for any MaxRows...
			For Each existing In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' The list is walked newest expiry first, so when several items share a
				' SalesOrderID the most recently cached one wins; capped and uncapped items are
				' matched the same way.
				If existing.IsMaxRows Then
					If GeneralHelpers.ExactMatch(existing.SalesOrderID, SalesOrderID) Then
						cacheitem = existing
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(existing.SalesOrderID, SalesOrderID) Then
						cacheitem = existing
						Exit For
					End If
				End If
			Next

			' Do we need to load?...
			If cacheitem.MasterData Is Nothing Then
				' Reached when no match was found; the current tick count becomes the ID that
				' CacheExists looks up.
				cacheitem.CacheItemID = Date.Now.Ticks
				cacheitem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchList)
				cacheitem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchList)
				cacheitem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchList)

				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim Dt As New DataTable
				' load...
				Dim startTicks As Long = Date.Now.Ticks
				cacheitem.Parameters = cacheitem.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					' Open connection...
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cacheitem.QueryTimeout,
						.CommandText = cacheitem.ProcName
					}
					cmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)

					' Run query...
					adapter.SelectCommand = cmd

					Dt.BeginLoadData() : adapter.Fill(Dt) : Dt.EndLoadData()

					' MaxRows is nullable, so when it is unset the comparison yields Nothing and
					' no cap applies. Example: MaxRows 500 with 620 rows keeps the first 500 and
					' sets IsMaxRows; MaxRows 0 with 3 rows leaves an empty clone with the same
					' columns.
					If Dt.Rows.Count > cacheitem.MaxRows Then
						cacheitem.IsMaxRows = True
						Dt = If(cacheitem.MaxRows.Value > 0, (From x In Dt).Take(cacheitem.MaxRows.Value).CopyToDataTable, Dt.Clone())
					End If

					cacheitem.MasterData = Dt
					' Only a successful fill is cached; on an exception Finalise records the error
					' and the item is not added.
					CacheItemList.Add(cacheitem)

					' Log query...
					cacheitem.Finalise(webUserName, startTicks)

				Catch ex As SqlException
					cacheitem.Finalise(webUserName, startTicks, , , ex)
				Catch ex As Exception
					cacheitem.Finalise(webUserName, startTicks, , ex)
				Finally
					' Close connection...
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try
				If Not cacheitem.Success Then
					Return cacheitem
				End If
			End If
			If cacheitem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
			End If
			Return cacheitem
		Finally
			' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
#End Region ' Get

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property SalesOrderID As Integer?
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			Return parameters
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal SalesOrderID As Integer? _
		)
		Me.SalesOrderID = SalesOrderID
	End Sub
End Class

Public Module Fields
	Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"
	Public DISPATCHQTY As String = "DISPATCHQTY"
	Public ITEMQTY As String = "ITEMQTY"
	Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
	Public PRODUCTCODE As String = "PRODUCTCODE"
	Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
	Public RETURNQTY As String = "RETURNQTY"
	Public SALESORDERID As String = "SALESORDERID"
	Public SALESORDERLINEID As String = "SALESORDERLINEID"
	Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
