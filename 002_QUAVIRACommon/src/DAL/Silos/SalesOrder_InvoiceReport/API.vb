' Runs the invoice report stored procedure for one sales order and keeps each result in an
' in-memory list that all calls on the same API instance share. Get first drops expired entries,
' then reuses the entry with the latest expiry whose SalesOrderID matches. It queries the database
' only when no entry matches. A fresh result is cut to the configured row cap, added to the list
' and finalised with its start time and any error. RENNONOR hooks are raised around the query and
' again for capped results.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.SalesOrder_InvoiceReport
Public Class API
Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrder_InvoiceReport"
''' <summary>
''' Scans the live list each time, so an entry that Get has already purged as expired no longer
''' counts.
''' </summary>
Default Public ReadOnly Property CacheExists(id As Long) As Boolean
	Get
		Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
	End Get
End Property
Public Sub New(ByVal appDbCredentials As AppDBCredentials)
	_appDbCredentials = appDbCredentials
End Sub
Public Function [Get](
		Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem
	Dim DALCache As CacheItem = New CacheItem(SalesOrderID)
	DALCache.ProcName = "usp_GetSalesOrder_InvoiceReport"
	DALCache.RootName = "SalesOrder_InvoiceReport"
	DALCache.RootDisplayName = "SalesOrder_InvoiceReport"
	Dim webUserName As String = Nothing
	RENNONOR.LastActivityDateTime = System.DateTime.Now
	Try
		' Takes Count items and re-adds only the unexpired ones. A default BlockingCollection is
		' queue-ordered, so each entry is checked once and expired entries are dropped.
		For i As Integer = 1 To CacheItemList.Count
			Dim taken As CacheItem = Nothing
			If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(taken)
		Next
		' Latest expiry first, so the freshest of several matches wins; capped and uncapped
		' entries are matched on SalesOrderID alike.
		For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
			If item.IsMaxRows Then
				If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
					DALCache = item
					Exit For
				End If
			ElseIf GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
				DALCache = item
				Exit For
			End If
		Next
		' Still Nothing only when no entry matched, so the CacheItem built above is filled from
		' the database.
		If DALCache.MasterData Is Nothing Then
			DALCache.CacheItemID = System.DateTime.Now.Ticks
			DALCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_InvoiceReport)
			DALCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_InvoiceReport)
			DALCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_InvoiceReport)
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
					' If MaxRows is Nothing, the comparison yields Nothing and the block is
					' skipped. For example, MaxRows 500 with 620 rows keeps the first 500 and
					' flags the item.
					If rowCount > DALCache.MaxRows Then
						DALCache.IsMaxRows = True
						' Clone keeps the columns with no rows, because CopyToDataTable throws on
						' the empty sequence that Take(0) would give.
						DT = If(DALCache.MaxRows.Value > 0, DT.AsEnumerable.Take(DALCache.MaxRows.Value).CopyToDataTable, DT.Clone())
					End If
					DALCache.MasterData = DT
					' Added only after a successful fill, so a query that throws never enters the
					' cache.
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
			If Not DALCache.Success Then Return DALCache
		End If
		If DALCache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(DALCache)
		Return DALCache
	Finally
		' Runs on every exit, including cache hits where the show hook was never raised.
		RENNONOR.HideDALHourGlass?.Invoke()
	End Try
End Function
End Class
End Namespace
