' Serves the credit-from-type lookup table from an in-memory cache, and loads it through a stored
' procedure with no parameters when no cached copy exists. API.Get first drops expired entries
' from the shared CacheItemList and then reuses the entry with the latest expiry. Only on a miss
' does it open a connection, fill a DataTable, cap it at MaxRows and add the new CacheItem to the
' list. Each load outcome, success or exception, goes through Finalise, and the caller reads
' Success on the returned item.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Builders
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.CreditFromType
Public Module Fields
Public CREDITFROMTYPEID as String = "CREDITFROMTYPEID"
Public CREDITFROMTYPENAME as String = "CREDITFROMTYPENAME"
End Module
''' <summary>
''' SQLParameters is empty, so the procedure gets no arguments and cache entries differ only in when
''' they were loaded.
''' </summary>
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SQLParameter)
			Return parameters
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SQLParameter)
		Get
			Dim parameters As New List(Of SQLParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property
End Class
Public Class CacheExpiry
End Class
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' This list is shared by all Get calls on one API instance. Its default backing store is a
	''' ConcurrentQueue, so TryTake removes the oldest entry and Add appends at the back.
	''' </summary>
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "CreditFromType"
	Public ReadOnly Property CacheExists(ByVal id as Int64) As Boolean
		Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Public Function [Get]() As CacheItem

		Dim cacheItem As New CacheItem
		cacheItem.ProcName = "usp_GetCreditFromType"
		cacheItem.RootName = "CreditFromType"
		cacheItem.RootDisplayName = "CreditFromType"
		Dim webUserName As String = Nothing
		Dim rowCount As Int32

		RENNONOR.LastActivityDateTime = Date.Now()
		Try
			' The loop bound is read once, so each entry present at the start is taken and, if not
			' yet expired, re-added at the back. For example, three entries with one expired leave
			' two.
			For i As Integer = 1 To CacheItemList.Count
				Dim tmp_item As CacheItem = Nothing
				If Not CacheItemList.TryTake(tmp_item) Then Exit For
				If tmp_item.ExpiryDateTime > Date.Now() Then CacheItemList.Add(tmp_item)
			Next
			' This picks the entry that expires last. With an empty list, the fresh item built
			' above stays selected, and its Nothing MasterData forces a load.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				cacheItem = item
				Exit For
			Next
			If cacheItem.MasterData Is Nothing Then
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCreditFromType)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCreditFromType)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCreditFromType)
				Dim conn As New Connection
				Dim cmd As System.Data.SqlClient.SqlCommand
				Dim adapter As New System.Data.SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Int64 = Date.Now.Ticks
				cacheItem.parameters = cacheItem.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
					cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
					adapter.SelectCommand = cmd
					dt.BeginLoadData()
					adapter.Fill(dt)
					dt.EndLoadData()
					rowCount = dt.Rows.Count
					' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
					' and IsMaxRows is set. With MaxRows 0, an empty table with the same columns is
					' kept.
					If rowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
					End If
					cacheItem.MasterData = dt
					' This line is reached only after Fill succeeds, so a failed load never enters
					' the cache.
					CacheItemList.Add(cacheItem)
					cacheItem.Finalise(webUserName, startTicks,, Nothing, Nothing, False)
				Catch ex As SqlException
					cacheItem.Finalise(webUserName, startTicks,, Nothing, ex, False)
				Catch ex As Exception
					cacheItem.Finalise(webUserName, startTicks,, ex, Nothing, False)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try
				' A failed load returns early and skips the max-rows handler.
				If Not cacheItem.Success Then Return cacheItem
			End If
			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			Return cacheItem

		Finally
			' This runs on every exit, including cache hits where the hourglass was never shown.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class
End Namespace
