' Serves credit types for purchase-order actions from an in-memory cache, keyed by an IsActive
' flag that is sent to the stored procedure and reapplied as a row filter. API.Get purges expired
' entries, looks for a cached entry able to answer the requested flag, and on a miss loads the
' table, caps it at MaxRows and stores it. Whatever entry is used, Get returns a new CacheItem
' from ApplyLinq that holds a filtered copy of the rows, so the cached DataTable is not handed
' out. A failed load comes back unfiltered, straight from the load step.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Builders
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.CreditType_PurchaseOrderAction
Public Module Fields
Public CREDITTYPEID as String = "CREDITTYPEID"
Public CREDITTYPENAME as String = "CREDITTYPENAME"
Public ISACTIVE As String = "ISACTIVE"
End Module
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property IsActive As Boolean
	''' <summary>
	''' This always holds exactly one parameter, so LinqParameters has Count 1 and ApplyLinq takes
	''' its filtering branch.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SQLParameter)
			parameters.Add(CreateParameter("IsActive", System.Data.SqlDbType.Bit, ParameterDirection.Input, IsActive))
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
	Public Sub New()
	End Sub
	Public Sub New(ByVal IsActive As Boolean)
		Me.IsActive = IsActive
	End Sub
	''' <summary>
	''' Builds a detached result: metadata is copied from this entry and the flag is set to the
	''' requested value, which drives the filter. With IsActive False every row is kept; with True
	''' only rows whose ISACTIVE column is true are kept.
	''' </summary>
	Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
		Dim rows As IEnumerable(Of DataRow)
		Dim item As New CacheItem(Me.IsActive)
		item.IsActive = IsActive
		item.CacheItemID = Me.CacheItemID
		item.CacheExpiryMins = Me.CacheExpiryMins
		item.ExpiryDateTime = Me.ExpiryDateTime
		item.ProcName = Me.ProcName
		item.RootName = Me.RootName
		item.RootDisplayName = Me.RootDisplayName
		item.IsMaxRows = Me.IsMaxRows
		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Try
				' Field(Of Boolean) throws on a DBNull ISACTIVE value, which surfaces as the
				' wrapped exception below.
				rows = From row As DataRow In Me.MasterData Where (item.IsActive = False OrElse (item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) Select row
				rows = rows.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for CreditType_PurchaseOrderAction", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so an empty result becomes a
			' schema-only Clone instead.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				item.MasterData = rows.CopyToDataTable
			Else
				item.MasterData = MasterData.Clone
			End If
		Else
			item.MasterData = MasterData.Copy
		End If
		Return item
	End Function
End Class
Public Class CacheExpiry
End Class
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "CreditType_PurchaseOrderAction"
	Public ReadOnly Property CacheExists(ByVal id as Int64) As Boolean
		Get
				' An entry counts here whether or not it has expired but not yet been purged by
				' Get.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Public Function [Get](Optional ByVal IsActive As Boolean = False) As CacheItem

		Dim cacheItem As New CacheItem(IsActive)
		cacheItem.ProcName = "usp_GetCreditType_PurchaseOrderAction"
		cacheItem.RootName = "CreditType_PurchaseOrderAction"
		cacheItem.RootDisplayName = "CreditType_PurchaseOrderAction"
		Dim webUserName As String = Nothing
		Dim rowCount As Int32

		RENNONOR.LastActivityDateTime = Date.Now()
		Try
			For i As Int32 = 1 To CacheItemList.Count
				Dim tmp_item As CacheItem = Nothing
				If Not CacheItemList.TryTake(tmp_item) Then Exit For
				If tmp_item.ExpiryDateTime > Date.Now() Then CacheItemList.Add(tmp_item)
			Next
			' Entries are checked newest expiry first. A truncated entry is reused only when
			' ExactMatch holds between its flag and the request. An untruncated one is skipped
			' only when it was loaded with True and False is requested, so an entry loaded with
			' False serves either request and ApplyLinq narrows it.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				If item.IsMaxRows Then
					If item.IsActive.ExactMatch(IsActive) Then
						cacheItem = item
						Exit For
					End If
				Else
					If item.IsActive AndAlso item.IsActive <> IsActive Then
						Continue For
					End If
					cacheItem = item
					Exit For
				End If
			Next
			' On a miss, the item built above with the requested flag is loaded, and its
			' SQLParameters pass that flag to the procedure.
			If cacheItem.MasterData Is Nothing Then
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCreditType_PurchaseOrderAction)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCreditType_PurchaseOrderAction)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCreditType_PurchaseOrderAction)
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
					If rowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
					End If
					cacheItem.MasterData = dt
					' The entry is added only after Fill succeeds, so a failed load never enters
					' the list.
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
				' On failure the raw item is returned without ApplyLinq and without the max-rows
				' handler.
				If Not cacheItem.Success Then Return cacheItem
			End If
			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			' Cache hits and fresh loads both pass through ApplyLinq. For example, a cached False
			' entry with 40 rows, 30 of them active, yields 30 rows for a True request.
			Return cacheItem.ApplyLinq(IsActive)

		Finally
			' This runs on every exit, including cache hits that never showed the hourglass.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class
End Namespace
