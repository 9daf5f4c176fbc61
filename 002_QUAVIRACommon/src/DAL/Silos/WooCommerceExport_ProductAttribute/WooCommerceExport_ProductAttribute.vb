' Reads the attribute rows for an export product through usp_GetWooCommerceExport_ProductAttribute
' and keeps each filled result in memory, keyed by ExportProductID, until it expires. API.Get
' prunes expired entries and looks for the entry with the same ExportProductID that expires last.
' It queries only when that search leaves an item without MasterData. A result longer than the
' configured row cap is cut down and flagged, and HandleDALIsMaxRows is told about it each time it
' is returned. CacheItem holds the product filter and produces the SQL parameters for the query.
Imports System.Collections.Concurrent

Namespace DAL.Silos.WooCommerceExport_ProductAttribute

''' <summary>
''' Each string equals its field name, giving one spelling for the keys used with this data.
''' </summary>
Public Module Fields
	Public ATTRIBUTENAME As String = "ATTRIBUTENAME"
	Public ATTRIBUTEVALUE As String = "ATTRIBUTEVALUE"
	Public EXPORTPRODUCTID As String = "EXPORTPRODUCTID"
End Module

Public Class CacheItem
	Inherits DAL.Framework.CacheItem
	
	''' <summary>
	''' Product filter for the query. Nothing counts as its own key when Get matches entries.
	''' </summary>
	Public Property ExportProductID() As Integer?
	''' <summary>
	''' Each read calls CreateParameter again and returns a new one-item list.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
		Get			
			Dim parameters = New List(Of SqlClient.SqlParameter)			
			parameters.Add(Helpers.ParameterHelper.CreateParameter("ExportProductID", SqlDbType.Int, ParameterDirection.Input, ExportProductID))			
			Return parameters
		End Get
	End Property
	
	''' <summary>
	''' Wraps the same single parameter in a separate new list.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters = New List(Of SqlClient.SqlParameter)			
			parameters.AddRange(SQLParameters)			
			Return parameters
		End Get
	End Property
	
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Sub New(
		ByVal ExportProductID As Integer?
	)
		MyBase.New()
		Me.ExportProductID = ExportProductID
	End Sub
End Class

Public Class API
	
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
	
	''' <summary>
	''' Filled items kept across calls. The BlockingCollection allows TryTake and Add from several
	''' threads.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String
	
	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Any()
		End Get
	End Property
	
	Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		CacheName = "WooCommerceExport_ProductAttribute"
		_appDbCredentials = appDbCredentials
	End Sub
	
	Public Function [Get](Optional ByVal ExportProductID As Integer? = Nothing) As CacheItem
		Dim item As CacheItem = New CacheItem(ExportProductID)
		
		With item
			.ProcName = "usp_GetWooCommerceExport_ProductAttribute"
			.RootName = "WooCommerceExport_ProductAttribute"
			.RootDisplayName = "WooCommerceExport_ProductAttribute"
		End With
		
		Dim webUserName As String = Nothing
		QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Goes once through the queue as it stood when Count was read, putting back only items
			' whose expiry is still ahead.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next
			
			' Entries that expire last are checked first, so the latest of several entries for the
			' same product is reused.
			For Each CacheItem_ As CacheItem In CacheItemList.OrderByDescending(Function(_item As CacheItem) _item.ExpiryDateTime)
				If CacheItem_.IsMaxRows Then
					If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem_.ExportProductID, ExportProductID) Then
						item = CacheItem_
						Exit For
					End If
				ElseIf QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem_.ExportProductID, ExportProductID) Then
					item = CacheItem_
					Exit For
				End If
			Next
			
			If item.MasterData Is Nothing Then
				' The tick count doubles as the entry's ID for CacheExists.
				item.CacheItemID = DateTime.Now.Ticks
				item.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductAttribute)
				item.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductAttribute)
				' Timeout, expiry minutes and row cap are looked up for this procedure before the
				' query runs.
				item.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductAttribute)
				Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
				Dim DT As DataTable = New DataTable
				Dim startTicks As Long = DateTime.Now.Ticks
				' Stored on the item. The command gets its own list from a second call below,
				' since one SqlParameter cannot sit in two commands.
				item.Parameters = item.SQLParameters
				Try
					' The hourglass is shown only on this query path, but the outer Finally hides
					' it on every exit.
					QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
					' A failed open becomes a general Exception with the connection's error text.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					cmd = New SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = System.Data.CommandType.StoredProcedure,
						.CommandTimeout = item.QueryTimeout,
						.CommandText = item.ProcName
					}
					cmd.Parameters.AddRange(item.SQLParameters.ToArray)
					adapter.SelectCommand = cmd
					DT.BeginLoadData()
					adapter.Fill(DT)
					DT.EndLoadData()
					' Example: MaxRows 500 with 620 rows returned keeps the first 500 and sets
					' IsMaxRows. A MaxRows of 0 keeps an empty table with the same columns.
					If item.MaxRows.HasValue AndAlso DT.Rows.Count > item.MaxRows Then
						item.IsMaxRows = True
						DT = If(item.MaxRows.Value > 0, DT.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable, DT.Clone())
					End If
					item.MasterData = DT
					' Added to the cache only once the fill has succeeded.
					CacheItemList.Add(item)
					item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					' The kind of failure decides which Finalise argument carries the exception.
					item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Cleanup runs after both success and failure.
					If conn IsNot Nothing Then
						conn.CloseConn
					End If
					conn.Dispose
					adapter.Dispose
				End Try
				' A failed item is not cached and is returned without the capped-result notice.
				If Not item.Success Then
					Return item
				End If
			End If
			' The notice also fires when a capped item comes from the cache.
			If item.IsMaxRows Then
				QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
			End If
			
			Return item
		Finally
			' Runs on every exit, including cache hits.
			QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
	
End Class

Public Class CacheExpiry
End Class

End Namespace
