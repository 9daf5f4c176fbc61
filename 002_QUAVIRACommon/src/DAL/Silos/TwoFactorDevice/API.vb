' Loads two-factor device rows for a DBUserID and DeviceName pair from
' usp_Permissions_GetTwoFactorDevice and caches each loaded result per API instance. Get removes
' expired entries, then looks for the latest-expiring entry loaded with the same parameters. On a
' miss it queries the database with both values, caps the table at MaxRows and adds it to the
' cache. The matching cache entry is returned directly with no filtering step, so the cache can
' hold one entry per parameter pair.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.TwoFactorDevice
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Per-instance cache whose entries differ by their DBUserID and DeviceName.
		''' </summary>
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TwoFactorDevice"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function [Get](Optional DBUserID As Integer? = Nothing, Optional DeviceName As String = Nothing) As CacheItem
			Dim newItem As New CacheItem(DBUserID, DeviceName) With {.ProcName = "usp_Permissions_GetTwoFactorDevice", .RootName = "TwoFactorDevice", .RootDisplayName = "TwoFactorDevice"}
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' Each entry present at the start is taken once, and unexpired ones are re-added
				' at the tail, leaving only live entries.
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next
				' Search order is latest expiry first. A truncated entry (IsMaxRows) must
				' ExactMatch on both values. Otherwise DBUserID must ExactMatch and DeviceName is
				' compared with VB string equality, under which Nothing and an empty string are
				' equal. For example, Get(7, "Phone") reuses an unexpired entry loaded for 7 and
				' "Phone", but Get(7, "Tablet") misses and queries.
				For Each updatedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					If updatedItem.IsMaxRows Then
						If updatedItem.DBUserID.ExactMatch(DBUserID) AndAlso updatedItem.DeviceName.ExactMatch(DeviceName) Then
							newItem = updatedItem
							Exit For
						End If
					ElseIf updatedItem.DBUserID.ExactMatch(DBUserID) Then
						If updatedItem.DeviceName = DeviceName Then
							newItem = updatedItem
							Exit For
						End If
					End If
				Next
				If newItem.MasterData Is Nothing Then
					' The load time in ticks becomes the ID that CacheExists checks.
					newItem.CacheItemID = Date.Now.Ticks
					newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
					newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
					newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim DT As New DataTable
					Dim startTicks = Date.Now.Ticks
					' Each read of SQLParameters builds a new list, so Parameters and the command
					' hold separate lists.
					newItem.Parameters = newItem.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(conn.ConnectionError)
						End If
						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}
						cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)
						adapter.SelectCommand = cmd
						DT.BeginLoadData()
						adapter.Fill(DT)
						DT.EndLoadData()
						Dim totalRows As Integer = DT.Rows.Count
						' For example, MaxRows 50 with 80 rows keeps 50 and sets IsMaxRows.
						' MaxRows 0 keeps an empty table with the same columns.
						If totalRows > newItem.MaxRows Then
							newItem.IsMaxRows = True
							DT = If(newItem.MaxRows > 0, DT.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable, DT.Clone())
						End If
						newItem.MasterData = DT
						' Only a fill that reached here is cached; any exception skips this Add.
						CacheItemList.Add(newItem)
						newItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
					Catch sqlEX As SqlException
						newItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEX, False)
					Catch ex As Exception
						newItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try
					' A failed load returns before the max-rows handler; the outer Finally still
					' hides the hourglass.
					If newItem.Success = False Then
						Return newItem
					End If
				End If
				If newItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
				End If
				' Returns the cached instance itself, not a copy, so changes made to its
				' MasterData are seen by later cache hits.
				Return newItem
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class
	Public Class CacheExpiry
	End Class
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DBUserID As Integer?
		Public Property DeviceName As String
		''' <summary>
		''' Each read builds a new list holding both inputs. They are sent to the procedure and are
		''' also the values the search in Get compares.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeviceName", SqlDbType.VarChar, ParameterDirection.Input, DeviceName))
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
		''' <summary>
		''' Get builds its request item with this constructor, so both values are set before
		''' SQLParameters is read.
		''' </summary>
		Public Sub New(DBUserID As Integer?, DeviceName As String)
			Me.DBUserID = DBUserID
			Me.DeviceName = DeviceName
		End Sub
	End Class
	Public Module Fields
		Public DBUSERID As String = "DBUSERID"
		Public DEVICENAME As String = "DEVICENAME"
		Public SESSIONID As String = "SESSIONID"
	End Module
End Namespace
