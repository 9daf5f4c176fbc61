' Fetches the traffic-light rows from the usp_System_GetTrafficLight stored procedure and keeps
' them in an in-memory cache per API instance, so repeated calls reuse one load until it expires.
' API.Get first drops expired cache entries and takes the entry with the latest expiry, if there
' is one. Otherwise it opens a connection with the stored credentials, fills a DataTable, caps it
' at MaxRows and adds it to the cache. The result then goes through CacheItem.ApplyLinq, which
' filters the cached rows by TrafficLightID into a new item, so one cached table serves every ID.
' Fields supplies the column name the filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.TrafficLight
	Public Class API
		''' <summary>
		''' Credentials used to open the connection on each cache miss; set once in the constructor.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Cache for this API instance only; Get removes expired entries and adds new loads, and
		''' the CacheExists indexer searches it by CacheItemID.
		''' </summary>
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TrafficLight"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function [Get](Optional TrafficLightID As Integer? = Nothing) As CacheItem
			Dim newItem As New CacheItem With {.ProcName = "usp_System_GetTrafficLight", .RootName = "TrafficLight", .RootDisplayName = "TrafficLight"}
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' The upper bound is read once, so each entry present at the start is taken once.
				' BlockingCollection's default queue order puts kept entries back at the tail, so
				' after Count turns only unexpired entries remain, in their old order.
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next
				' Any unexpired entry will do because the procedure takes no parameters, and the
				' one expiring last is picked. If there is none, newItem keeps its Nothing
				' MasterData and the database path runs.
				For Each updatedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					newItem = updatedItem
					Exit For
				Next
				If newItem.MasterData Is Nothing Then
					' The load time in ticks becomes the ID that CacheExists looks up.
					newItem.CacheItemID = Date.Now.Ticks
					newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetTrafficLight)
					newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetTrafficLight)
					newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetTrafficLight)
					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim DT As New DataTable
					Dim startTicks = Date.Now.Ticks
					' Each read of SQLParameters builds a new list, so Parameters and the command
					' get separate lists.
					newItem.Parameters = newItem.SQLParameters
					Try
						' Show runs only on this database path, while the outer Finally hides the
						' hourglass on every path, including cache hits and early returns.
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
						' For example, MaxRows 500 with 620 rows returned keeps the first 500 and
						' sets IsMaxRows. If MaxRows is 0, an empty table with the same columns is
						' kept.
						If totalRows > newItem.MaxRows Then
							newItem.IsMaxRows = True
							DT = If(newItem.MaxRows > 0, DT.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable, DT.Clone())
						End If
						newItem.MasterData = DT
						' The item joins the cache only after a fill that got this far; any
						' earlier exception skips this Add, so failed loads stay out of the cache.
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
					' A failed load is returned as is, without filtering or the max-rows handler;
					' the outer Finally still runs.
					If newItem.Success = False Then
						Return newItem
					End If
				End If
				If newItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
				End If
				' The caller gets a filtered copy, never the cached item itself, so later calls
				' can filter the same table again.
				Return newItem.ApplyLinq(TrafficLightID)
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class
	Public Class CacheExpiry
	End Class
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		''' <summary>
		''' Always empty: the procedure is called without parameters, and TrafficLightID filtering
		''' happens in ApplyLinq.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				Return parameters
			End Get
		End Property
		Public Property TrafficLightID As Integer?
		''' <summary>
		''' Always holds at least the TrafficLightID entry, so for this class ApplyLinq always takes
		''' its filtering branch.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TrafficLightID", SqlDbType.Int, ParameterDirection.Input, TrafficLightID))
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property
		''' <summary>
		''' Builds a new CacheItem that carries the cache metadata and IsMaxRows plus a new
		''' DataTable; the source MasterData is only read. For example, cached rows with
		''' TRAFFICLIGHTID 1, 2 and 3 give one row for TrafficLightID 2 and all three for Nothing.
		''' </summary>
		Public Function ApplyLinq(TrafficLightID As Integer?) As CacheItem
			Dim updatedItem As New CacheItem With {.TrafficLightID = TrafficLightID, .CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName}
			updatedItem.IsMaxRows = IsMaxRows
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim LinqResult As IEnumerable(Of System.Data.DataRow)
				Try
					LinqResult = MasterData.AsEnumerable.Where(Function(row As DataRow) (TrafficLightID Is Nothing OrElse row.Field(Of Integer?)(Fields.TRAFFICLIGHTID) = TrafficLightID)).Select(Function(row As DataRow) row)
					' ToList runs the query here, so a bad column or cast fails inside this Try
					' and is rethrown with the TrafficLight context.
					LinqResult = LinqResult.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TrafficLight", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
				' gives the same columns with no rows.
				If LinqResult IsNot Nothing AndAlso LinqResult.Count > 0 Then
					updatedItem.MasterData = LinqResult.CopyToDataTable
				Else
					updatedItem.MasterData = MasterData.Clone
				End If
			Else
				updatedItem.MasterData = MasterData.Copy
			End If
			Return updatedItem
		End Function
	End Class
	Public Module Fields
		Public ADMINNAME As String = "ADMINNAME"
		Public BACKCOLORHEX As String = "BACKCOLORHEX"
		Public FORECOLORHEX As String = "FORECOLORHEX"
		''' <summary>
		''' Column name that ApplyLinq filters on.
		''' </summary>
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public TRAFFICLIGHTNAME As String = "TRAFFICLIGHTNAME"
		Public ISAMBER As String = "ISAMBER"
		Public ISBLACK As String = "ISBLACK"
		Public ISBLUE As String = "ISBLUE"
		Public ISBROWN As String = "ISBROWN"
		Public ISCYAN As String = "ISCYAN"
		Public ISDARKBLUE As String = "ISDARKBLUE"
		Public ISDARKGREY As String = "ISDARKGREY"
		Public ISGREEN As String = "ISGREEN"
		Public ISGREY As String = "ISGREY"
		Public ISGREYEDOUT As String = "ISGREYEDOUT"
		Public ISLIGHTPURPLE As String = "ISLIGHTPURPLE"
		Public ISPURPLE As String = "ISPURPLE"
		Public ISRED As String = "ISRED"
		Public ISWHITE As String = "ISWHITE"
		Public ISYELLOW As String = "ISYELLOW"
		Public ISDARKBROWN As String = "ISDARKBROWN"
		Public ISDARKGREEN As String = "ISDARKGREEN"
		Public ISDARKPURPLE As String = "ISDARKPURPLE"
		Public ISLIGHTBLUE As String = "ISLIGHTBLUE"
		Public ISLIGHTBROWN As String = "ISLIGHTBROWN"
		Public ISLIGHTCYAN As String = "ISLIGHTCYAN"
		Public ISLIGHTGREEN As String = "ISLIGHTGREEN"
		Public ISLIGHTTURQOUISE As String = "ISLIGHTTURQOUISE"
		Public ISMAGENTA As String = "ISMAGENTA"
		Public ISORANGE As String = "ISORANGE"
		Public ISPALEBLUE As String = "ISPALEBLUE"
		Public ISPINK As String = "ISPINK"
		Public ISROYALBLUE As String = "ISROYALBLUE"
		Public ISSALMON As String = "ISSALMON"
		Public ISTEAL As String = "ISTEAL"
		Public ISTURQUOISE As String = "ISTURQUOISE"
	End Module
End Namespace
