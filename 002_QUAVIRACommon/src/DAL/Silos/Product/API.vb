' Reads, saves and deletes product records through stored procedures, using one set of database
' credentials per instance. Get first drops expired entries from an in-memory cache and reuses the
' first cached item whose product ID matches. Only when nothing matches does it run
' usp_GetProduct, trim the rows to the configured maximum and cache the result. Save and Delete
' run their procedures directly and expire related caches afterwards. Each public call stamps
' RENNONOR.LastActivityDateTime and hides the hourglass in an outer Finally, so it is hidden on
' every exit. Failures while connecting or executing are recorded through Finalise and returned,
' not thrown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product

''' <summary>
''' Holds its own cache, so two API instances never share cached product results.
''' </summary>
Public Class API

	''' <summary>
	''' Supplies server, database, user name and password to every OpenConn call in Get, Save and
	''' Delete.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' BlockingCollection is thread-safe and by default first-in first-out, which the pruning loop
	''' in Get relies on.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Product"

#Region " Constructors "
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
#End Region

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	''' <summary>
	''' Returns a CacheItem, either one reused from the cache or one freshly filled from the
	''' database; the ProductID, Nothing included, is the key compared by ExactMatch.
	''' </summary>
	Public Function [Get](Optional ByVal ProductID As Integer? = Nothing) As CacheItem

		' Used as the result only when no cached item matches; its MasterData is then checked to
		' decide whether to query.
		Dim nci As New CacheItem(ProductID)
		nci.ProcName = "usp_GetProduct"
		nci.RootName = "Product"
		nci.RootDisplayName = "Product"

		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			Dim taken As CacheItem = Nothing
			' Takes each item from the front once and re-adds only unexpired ones at the back. For
			' example, with A expired and B and C live, three passes leave B and C. Items added by
			' other threads after Count was read are not visited.
			For i As Integer = CacheItemList.Count To 1 Step -1
				If Not CacheItemList.TryTake(taken) Then Exit For
				If taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			' Searches items with the latest expiry first, and the first exact match is taken.
			' Both branches pick it in the same way, so IsMaxRows does not change which item is
			' chosen.
			For Each item In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
				If item.IsMaxRows Then
					If ExactMatch(item.ProductID, ProductID) Then
						nci = item
						Exit For
					End If
				ElseIf ExactMatch(item.ProductID, ProductID) Then
					nci = item
					Exit For
				End If
			Next

			' Reached on a cache miss, and on a cached item whose MasterData is still Nothing.
			If nci.MasterData Is Nothing Then

				' The ID comes from the clock ticks. Two items created within the same tick would
				' share an ID, and CacheExists still reports True for it.
				nci.CacheItemID = Date.Now.Ticks
				' Timeout, expiry and row limit are read per miss from settings keyed by the
				' procedure, so changed settings apply to the next query.
				nci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct)
				nci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct)
				nci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct)

				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dt As New DataTable
				' Taken before connecting, so the start time handed to Finalise also covers
				' opening the connection.
				Dim startTicks As Long = Date.Now.Ticks

				nci.Parameters = nci.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open becomes a general Exception carrying ConnectionError, which
					' the second Catch records.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = nci.QueryTimeout,
						.CommandText = nci.ProcName
						}
					cmd.Parameters.AddRange(nci.SQLParameters.ToArray)

					adapter.SelectCommand = cmd

					' BeginLoadData suspends notifications, index upkeep and constraints while
					' Fill loads rows, and EndLoadData restores them.
					dt.BeginLoadData
					adapter.Fill(dt)
					dt.EndLoadData

					Dim rowsReturned As Integer = dt.Rows.Count

					' Rows beyond MaxRows are dropped and IsMaxRows is set. For example, with
					' MaxRows 500 and 650 rows returned, the first 500 are kept. If MaxRows is 0
					' or less, an empty table with the same columns is kept.
					If rowsReturned > nci.MaxRows Then
						nci.IsMaxRows = True
						dt = If(nci.MaxRows > 0, dt.AsEnumerable.Take(nci.MaxRows).CopyToDataTable, dt.Clone())
					End If

					nci.MasterData = dt

					' Only a successful fill is cached. A failed query is never added, so the next
					' call queries again.
					CacheItemList.Add(nci)

					nci.Finalise(webUserName, startTicks, Nothing)

				Catch ex As SqlException
					' SQL errors go in Finalise's fifth argument and all other errors in the
					' fourth.
					nci.Finalise(webUserName, startTicks, Nothing, , ex)
				Catch ex As Exception
					nci.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try

				' A failed query returns at once, skipping the MaxRows handler; the outer Finally
				' still hides the hourglass.
				If Not nci.Success Then
					Return nci
				End If

			End If

			' Runs for cached hits as well, so the handler fires each time a truncated item is
			' returned.
			If nci.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(nci)
			End If

			Return nci

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Sends every argument to usp_SaveProduct and returns a ProcResult whose ReturnValue holds the
	''' saved product's ID on success.
	''' </summary>
	Public Function Save(
			ByVal ColourID As Integer?,
			ByVal IsActive As Boolean,
			ByVal ProducerID As Integer?,
			ByVal ProductCategoryID As Integer?,
			ByVal ProductCode As String,
			ByVal ProductID As Integer?,
			ByVal ProductName As String,
			ByVal ProductStrength As Decimal?,
			ByVal ProductSubCategoryID As Integer?,
			ByVal ProductTypeID As Integer?,
			ByVal ProductVolume As Decimal?,
			ByVal ProductWeight As Decimal?,
			ByVal RegionID As Integer?,
			ByVal VATTypeID As Integer?,
			ByVal Vintage As Integer?) As ProcResult

		'@ColourID int - Input
		'@IsActive bit - Input
		'@ProducerID int - Input
		'@ProductCategoryID int - Input
		'@ProductCode varchar(255) - Input
		'@ProductID int - InputOutput
		'@ProductName varchar(255) - Input
		'@ProductStrength decimal(18, 2) - Input
		'@ProductSubCategoryID int - Input
		'@ProductTypeID int - Input
		'@ProductVolume decimal(18, 2) - Input
		'@ProductWeight decimal(18, 2) - Input
		'@RegionID int - Input
		'@VATTypeID int - Input
		'@Vintage int - Input

		Dim parameters As New List(Of SqlParameter)

		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))
			parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
			parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
			parameters.Add(ParameterHelper.CreateParameter("ProductCode", SqlDbType.VarChar, ParameterDirection.Input, ProductCode))
			' InputOutput, so the procedure can pass back an ID, for example for a new product,
			' which is read after execution.
			parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
			parameters.Add(ParameterHelper.CreateParameter("ProductName", SqlDbType.VarChar, ParameterDirection.Input, ProductName))
			parameters.Add(ParameterHelper.CreateParameter("ProductStrength", SqlDbType.Decimal, ParameterDirection.Input, ProductStrength))
			parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
			parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
			parameters.Add(ParameterHelper.CreateParameter("ProductVolume", SqlDbType.Decimal, ParameterDirection.Input, ProductVolume))
			parameters.Add(ParameterHelper.CreateParameter("ProductWeight", SqlDbType.Decimal, ParameterDirection.Input, ProductWeight))
			parameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
			parameters.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))
			parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Vintage))

			Dim result As New ProcResult With {
				.ProcName = "usp_SaveProduct",
				.RootName = "Product",
				.Parameters = parameters,
				.ProcType = ProcType.SAVE
				}

			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection
			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd = New SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProduct),
					.CommandText = result.ProcName
				}

				cmd.Parameters.AddRange(parameters.ToArray)
				cmd.ExecuteNonQuery()

				' Add any output variables to the .ReturnValue property if required
				If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ProductID")
				Else
					result.ReturnValue = cmd.Parameters("@ProductID").Value
				End If

				result.Finalise(webUserName, startTicks, Nothing)

			Catch ex As SqlException
				result.Finalise(webUserName, startTicks, , , ex)

			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)

			Finally
				' In Finally, so related caches are expired whether or not the save succeeded.
				CacheExpiry.ExpireSaveRelatedCache()

				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()

			End Try

			Return result

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

	''' <summary>
	''' Runs usp_DeleteProduct for one product ID and returns a ProcResult with no return value set.
	''' </summary>
	Public Function Delete(ProductID As Integer?) As ProcResult

		'@ProductID int - Input

		Dim parameters As New List(Of SqlParameter)

		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try
			parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

			Dim result As New ProcResult With {
				.ProcName = "usp_DeleteProduct",
				.RootName = "Product",
				.Parameters = parameters,
				.ProcType = ProcType.DELETE
				}

			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection
			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd = New SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProduct),
					.CommandText = result.ProcName
					}

				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks, Nothing)

			Catch ex As SqlException
				result.Finalise(webUserName, startTicks, , , ex)

			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)

			Finally
				' In Finally, so related caches are expired even when the delete failed.
				CacheExpiry.ExpireDeleteRelatedCache()

				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()

			End Try

			Return result

		Finally
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

End Class
End Namespace
