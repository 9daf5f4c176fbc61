' Caches the rows from usp_GetWooCommerceExport_Category for each LevelNo value and serves
' repeated requests from memory until each entry expires. API.Get first drops expired entries from
' its BlockingCollection. It then reuses the entry that expires last among those whose LevelNo
' matches, and queries the database only when the chosen item has no MasterData. CacheItem carries
' the LevelNo filter and builds the SQL parameter list for the query.
Imports System.Collections.Concurrent

Namespace DAL.Silos.WooCommerceExport_Category

''' <summary>
''' Each field holds its own name as text, so code that reads these keys can use the field instead
''' of a literal.
''' </summary>
Public Module Fields
	Public CATEGORYID As String = "CATEGORYID"
	Public CATEGORYNAME As String = "CATEGORYNAME"
	Public ISADD As String = "ISADD"
	Public PARENTWOOCOMMERCECATEGORYID As String = "PARENTWOOCOMMERCECATEGORYID"
	Public WOOCOMMERCECATEGORYID As String = "WOOCOMMERCECATEGORYID"
	Public LEVELNO As String = "LEVELNO"
	Public ISUPDATE As String = "ISUPDATE"
	Public PREVCATEGORYNAME As String = "PREVCATEGORYNAME"
	Public PREVPARENTWOOCOMMERCECATEGORYID As String = "PREVPARENTWOOCOMMERCECATEGORYID"
End Module

Public Class CacheItem
	Inherits DAL.Framework.CacheItem
	
	''' <summary>
	''' Filter sent to the procedure. Nothing is a key of its own, and Get compares it with
	''' ExactMatch.
	''' </summary>
	Public Property LevelNo() As Integer?
	
	''' <summary>
	''' Calls CreateParameter again on every read and returns a new one-item list, so each caller
	''' gets its own list.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
		Get
			
			Dim parameters = New List(Of SqlClient.SqlParameter)
			parameters.Add(Helpers.ParameterHelper.CreateParameter("LevelNo", SqlDbType.Int, ParameterDirection.Input, LevelNo))
			
			Return parameters
		End Get
	End Property
	
	''' <summary>
	''' Copies SQLParameters into a further new list and adds nothing of its own.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters = New List(Of SqlClient.SqlParameter)
			
			parameters.AddRange(SQLParameters)
			
			Return parameters
		End Get
	End Property
	
	Public Sub New()

	End Sub
	
	Public Sub New(
		ByVal LevelNo As Integer?
	)
		Me.LevelNo = LevelNo
	End Sub
	
End Class

Public Class API
	
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
	
	''' <summary>
	''' Holds every filled item across calls. A BlockingCollection allows TryTake and Add from
	''' several threads.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String
	
	''' <summary>
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Any()
		End Get
	End Property
	
	Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		CacheName = "WooCommerceExport_Category"
		_appDbCredentials = appDbCredentials
	End Sub
	
	Public Function [Get](Optional ByVal LevelNo As Integer? = Nothing) As CacheItem
		Dim item As CacheItem = New CacheItem(LevelNo)
		
		With item
			.ProcName = "usp_GetWooCommerceExport_Category"
			.RootName = "WooCommerceExport_Category"
			.RootDisplayName = "WooCommerceExport_Category"
		End With
		
		Dim webUserName As String = Nothing
		QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			' Count is read once, and the default queue order means each current item is taken one
			' time. Only items whose ExpiryDateTime is still in the future are put back. Example:
			' three items with one expired leaves two.
			For i As Integer = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next
			
			' Ordering by ExpiryDateTime descending means that when several entries share a
			' LevelNo, the one expiring last is reused. Capped and uncapped entries are matched
			' the same way.
			For Each CacheItem_ As CacheItem In CacheItemList.OrderByDescending(Function(_item As CacheItem) _item.ExpiryDateTime)
				If CacheItem_.IsMaxRows Then
					If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem_.LevelNo, LevelNo) Then
						item = CacheItem_
						Exit For
					End If
				ElseIf QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(CacheItem_.LevelNo, LevelNo) Then
					item = CacheItem_
					Exit For
				End If
			Next
			
			' Only an item without MasterData triggers a query. A reused entry that already holds
			' data goes straight to the capped-result notice.
			If item.MasterData Is Nothing Then
				' The current tick count becomes the entry's ID, which CacheExists looks up.
				item.CacheItemID = DateTime.Now.Ticks
				item.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Category)
				item.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Category)
				item.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Category)
				Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
				Dim DT As DataTable = New DataTable
				Dim startTicks As Long = DateTime.Now.Ticks
				' The command below gets its parameters from a separate call to SQLParameters,
				' because a SqlParameter may belong to only one parameter collection at a time.
				item.Parameters = item.SQLParameters
				Try
					QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
					' A failed open is raised as a plain Exception carrying the connection's error
					' text, so the general Catch records it.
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
					' Example: MaxRows 200 with 350 rows keeps 200 and sets IsMaxRows. With
					' MaxRows 0, an empty table with the same columns is kept.
					If item.MaxRows.HasValue AndAlso DT.Rows.Count > item.MaxRows Then
						item.IsMaxRows = True
						DT = If(item.MaxRows.Value > 0, DT.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable, DT.Clone())
					End If
					item.MasterData = DT
					' The item is cached only after a successful fill. Any exception before this
					' point leaves the cache unchanged.
					CacheItemList.Add(item)
					item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch ex As SqlClient.SqlException
					' SQL errors and other errors go to different Finalise arguments.
					item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs whether or not the query failed, closing and disposing the connection
					' and the adapter.
					If conn IsNot Nothing Then
						conn.CloseConn
					End If
					conn.Dispose
					adapter.Dispose
				End Try
				' A failed item is returned at once, without reaching the capped-result handler.
				If Not item.Success Then
					Return item
				End If
			End If
			' Capped items raise the handler on every return, both when fresh and when served from
			' the cache.
			If item.IsMaxRows Then
				QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
			End If
			
			Return item
		Finally
			' Hides the hourglass on every exit, including cache hits where it was never shown.
			QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
	
End Class

Public Class CacheExpiry

End Class

End Namespace
