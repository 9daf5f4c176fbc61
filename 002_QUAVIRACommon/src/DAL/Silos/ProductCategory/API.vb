' Reads, saves and deletes product categories through stored procedures, keeping fetched results
' in an in-memory cache of CacheItem objects for each API instance. Get purges expired items, then
' looks for a cached item whose filters cover the request and queries the database only when none
' does, adding the new item to the cache. Save and Delete run their procedures directly and,
' whether they succeed or fail, call CacheExpiry to expire related cached data. Each public call
' stamps RENNONOR.LastActivityDateTime, shows the DAL hourglass around database work, hides it in
' an outer Finally and reports its outcome through Finalise on the returned object.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data

Namespace DAL.Silos.ProductCategory

	Public Class API

		''' <summary>
		''' Supplies server, database and login for every connection opened by Get, Save and Delete.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Thread-safe store shared by all Get calls on this instance; CacheExists and the purge
		''' loop both read it.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ProductCategory"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return (From item In CacheItemList Where item.CacheItemID = id).Any()
			End Get
		End Property

		''' <summary>
		''' Returns a cached or freshly queried item for the given filters, with ApplyLinq applied
		''' to it. A failed query returns the item unfiltered.
		''' </summary>
		Public Function [Get](Optional ProductCategoryID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing) As CacheItem

			' The new item has no MasterData, so it is fetched from the database later unless the
			' cache scan replaces it.
			Dim ci As New CacheItem(ProductCategoryID, ProductTypeID)
			ci.ProcName = "usp_GetProductCategory"
			ci.RootName = "ProductCategory"
			ci.RootDisplayName = "ProductCategory" 'RootName

			Dim webUserName As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' Remove all expired cache items
				Dim expiredItem As CacheItem = Nothing
				' Count is read once. The default BlockingCollection queue is FIFO, so each item
				' is taken from the front once and re-added at the back only if it has not
				' expired. Expired items are simply dropped.
				For itemIndex As Integer = 1 To CacheItemList.Count
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then
						CacheItemList.Add(expiredItem)
					End If
				Next

				Dim dataItem As CacheItem
				For Each dataItem In (From item In CacheItemList
											 Order By item.ExpiryDateTime Descending)

					' Truncated data may lack rows that a narrower request needs, so a truncated
					' item is reused only when both filters match exactly.
					If dataItem.IsMaxRows Then
						If ExactMatch(dataItem.ProductCategoryID, ProductCategoryID) AndAlso
								ExactMatch(dataItem.ProductTypeID, ProductTypeID) Then
							ci = dataItem
							Exit For
						End If
						' ..and for everything else if we have already executed a query without the MaxRows flag set
					Else

						' Check to see if we are able to satisfy this request using an existing cache item and then,
						' if not, get the data from the database
						If dataItem.ProductCategoryID IsNot Nothing AndAlso Not ExactMatch(dataItem.ProductCategoryID, ProductCategoryID) Then
							' A cached item with a null filter covers any value for that filter.
							' For example, an item fetched with (Nothing, 3) serves a request for
							' (5, 3) when ExactMatch holds for 3 and 3.
							Continue For
						End If

						If dataItem.ProductTypeID IsNot Nothing AndAlso Not ExactMatch(dataItem.ProductTypeID, ProductTypeID) Then
							Continue For
						End If

						ci = dataItem
						Exit For

					End If

				Next

				' No cache item found - cache item is not valid or expired or we want to ignore cache, so we need to get the data from the databasse
				If ci.MasterData Is Nothing Then

					' CacheExists looks items up by this value.
					ci.CacheItemID = DateTime.Now.Ticks ' Set unique ID
					' Timeout, expiry and row cap are looked up per procedure.
					ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductCategory)
					ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductCategory)
					ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductCategory)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dt As New DataTable

					' Captured before the connection opens and passed to every Finalise call
					' below.
					Dim startTicks As Long = DateTime.Now.Ticks

					' Set parameters
					ci.Parameters = ci.SQLParameters

					Try

						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open becomes an exception so that the general Catch records it
						' through Finalise.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = ci.QueryTimeout,
							.CommandText = ci.ProcName
						}

						cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

						adapter.SelectCommand = cmd

						' Suspends notifications, index maintenance and constraints while the
						' adapter fills, then re-enables them in one step.
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()

						Dim totRows As Integer = dt.Rows.Count

						' A null MaxRows makes this comparison Nothing, which If treats as False.
						' With MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is
						' set. With MaxRows 0, any row yields an empty clone that keeps only the
						' schema.
						If totRows > ci.MaxRows Then
							ci.IsMaxRows = True
							dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable, dt.Clone())
						End If

						ci.MasterData = dt

						' Reached only after a successful fill, so a failed query is never cached.
						CacheItemList.Add(ci)

						ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						' SqlExceptions go in a different Finalise argument from other exceptions.
						' The same split appears in Save and Delete.
						ci.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' On failure the raw item is returned without the max-rows handler or
					' ApplyLinq.
					If Not ci.Success Then
						Return ci
					End If

				End If

				If ci.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
				End If

				' The request's filters are applied on every path, including cache hits whose data
				' was fetched for a wider request.
				Return ci.ApplyLinq(ProductCategoryID, ProductTypeID)

			Finally
				' Runs even on a cache hit, where the hourglass was never shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' ProductCategoryID is sent as InputOutput so the procedure can return an ID. That ID
		''' becomes result.ReturnValue.
		''' </summary>
		Public Function Save(ProductCategoryID As Integer?, ProductCategoryName As String, ProductTypeID As Integer?) As ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				parameters.Add(CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.InputOutput, ProductCategoryID))
				parameters.Add(CreateParameter("ProductCategoryName", SqlDbType.VarChar, ParameterDirection.Input, ProductCategoryName))
				parameters.Add(CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))

				Dim result As New ProcResult With {
					.ProcName = "usp_SaveProductCategory",
					.RootName = "ProductCategory",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.SAVE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductCategory),
						.CommandText = result.ProcName
					}

					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' A missing output value is turned into an exception, so the result is
					' finalised as failed.
					If cmd.Parameters("@ProductCategoryID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for ProductCategoryID")
					End If

					' A boxed Integer unboxes directly to Integer?.
					result.ReturnValue = DirectCast(cmd.Parameters("@ProductCategoryID").Value, Integer?)

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Related cache is expired even when the save failed.
					CacheExpiry.ExpireSaveRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return result

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Deletes one category by ID. No return value is read from the procedure.
		''' </summary>
		Public Function Delete(ProductCategoryID As Integer?) As ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				parameters.Add(CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))

				Dim result As New ProcResult With {
					.ProcName = "usp_DeleteProductCategory",
					.RootName = "ProductCategory",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.DELETE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductCategory),
						.CommandText = result.ProcName
					}

					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Cache expiry runs in Finally, so it also happens after a failed delete.
					CacheExpiry.ExpireDeleteRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return result

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace
