' Serves credit types for sales-order actions from an in-memory cache, keyed by an IsActive flag
' that is passed to the stored procedure and reapplied as a row filter. API.Get purges expired
' entries from the shared CacheItemList, then chooses a reusable entry or loads a fresh table
' capped at MaxRows. It hands back a new CacheItem built by ApplyLinq, except when the load fails.
' Fields names seven columns, of which only ISACTIVE is read here, by the ApplyLinq filter.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Builders
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.CreditType_SalesOrderAction
Public Module Fields
Public CREDITTYPEID as String = "CREDITTYPEID"
Public CREDITTYPENAME as String = "CREDITTYPENAME"
Public ISACTIVE As String = "ISACTIVE"
Public ISNOTSTOCKRELATED As String = "ISNOTSTOCKRELATED"
Public ISDELIVERY As String = "ISDELIVERY"
Public ISPRICECORRECTION As String = "ISPRICECORRECTION"
Public ISRELATEDORDERLINEREQ As String = "ISRELATEDORDERLINEREQ"
End Module
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property IsActive As Boolean
	''' <summary>
	''' The single IsActive parameter keeps LinqParameters non-empty, so ApplyLinq filters rather
	''' than copying.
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
	''' Returns a new item with this entry's metadata and rows filtered by the requested flag: False
	''' keeps all rows, True keeps only rows whose ISACTIVE column is true.
	''' </summary>
	Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
		Dim rows As IEnumerable(Of DataRow)
		' The constructor takes this entry's flag, but the next line overwrites it, so the result
		' carries the requested flag.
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
				' A DBNull in ISACTIVE makes Field(Of Boolean) throw, and that error is rethrown
				' wrapped below.
				rows = From row As DataRow In Me.MasterData Where (item.IsActive = False OrElse (item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) Select row
				rows = rows.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for CreditType_SalesOrderAction", ex)
			End Try
			' CopyToDataTable rejects an empty sequence, hence the schema-only Clone when nothing
			' matches.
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
	''' <summary>
	''' The list is shared by every Get call on this instance and lives as long as the instance.
	''' </summary>
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "CreditType_SalesOrderAction"
	Public ReadOnly Property CacheExists(ByVal id as Int64) As Boolean
		Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Public Function [Get](Optional ByVal IsActive As Boolean = False) As CacheItem

		Dim cacheItem As New CacheItem(IsActive)
		cacheItem.ProcName = "usp_GetCreditType_SalesOrderAction"
		cacheItem.RootName = "CreditType_SalesOrderAction"
		cacheItem.RootDisplayName = "CreditType_SalesOrderAction"
		Dim webUserName As String = Nothing
		Dim rowCount As Int32

		RENNONOR.LastActivityDateTime = Date.Now()
		Try
			' A failed TryTake just wastes that pass instead of ending the loop. Surviving entries
			' are re-added at the back of the queue, so the passes, counted once at the start,
			' reach each original entry once.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
			Next
			' For example, with cached A (loaded True, not truncated) and B (loaded False), a
			' False request skips A and takes B. A True request takes whichever expires later. A
			' truncated entry would need ExactMatch with the request.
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
			' Nothing matched, so the item built above with the requested flag is loaded from the
			' database.
			If cacheItem.MasterData Is Nothing Then
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCreditType_SalesOrderAction)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCreditType_SalesOrderAction)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCreditType_SalesOrderAction)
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
					' Truncation sets IsMaxRows, so later Get calls reuse this entry only for an
					' exact flag match.
					If rowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = True
						dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
					End If
					cacheItem.MasterData = dt
					' The entry joins the list only after Fill succeeds.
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
				' A failed load returns the unfiltered item and skips the max-rows handler.
				If Not cacheItem.Success Then Return cacheItem
			End If
			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			' Even a fresh load is returned through ApplyLinq, so callers get a copy rather than
			' the cached table.
			Return cacheItem.ApplyLinq(IsActive)

		Finally
			' This runs on every exit, including cache hits where ShowDALHourGlass was never
			' called.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class
End Namespace
