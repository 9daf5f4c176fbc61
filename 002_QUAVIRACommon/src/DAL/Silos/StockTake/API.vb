Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StockTake
	''' <summary>
	''' Reads a stock take through an in-memory cache, and saves or deletes one with stored
	''' procedures. Database errors are caught and passed to Finalise on the returned object; they
	''' are not rethrown here.
	''' </summary>
	Public Class API

#Region "Vars and Properties"
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Friend so the CacheExpiry classes can clear it after any change that makes cached stock
		''' takes stale.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "StockTake"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property
#End Region

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region "Get"
		Public Function [Get](
		 Optional ByVal StocktakeID As Int32? = Nothing
		) As CacheItem

			Dim ciStockTake As New CacheItem(StocktakeID)
			With ciStockTake
				.ProcName = "usp_GetStockTake"
				.RootName = "StockTake"
				.RootDisplayName = "StockTake"
			End With

			Dim webUserName As String = Nothing
			' Stamped before the cache lookup, so a cache hit also counts as activity.
			RENNONOR.LastActivityDateTime = Date.Now
			Try

				'Perform expire first
				'Find all Invalid items and remove/invalidate them
				'See if we have any old cache 
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next
				'Try and get a valid Entry 
				For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Entries are visited latest-expiry first, so the first StocktakeID match is
					' the most recently fetched one.
					If ci.IsMaxRows Then
						If GeneralHelpers.ExactMatch(ci.StocktakeID, StocktakeID) Then
							ciStockTake = ci
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(ci.StocktakeID, StocktakeID) Then
							ciStockTake = ci
							Exit For
						End If
					End If
				Next

				'We always need to get at least the basic data
				If ciStockTake.MasterData Is Nothing Then
					' Only a miss gets here. An item goes into the cache only after MasterData is
					' set, so a cached item never reaches this block.
					With ciStockTake
						.CacheItemID = Date.Now.Ticks()
						.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake)
						.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake)
						.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake)
					End With

					Dim conn As New Connection

					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dt As New DataTable

					Dim startTicks As Long = Date.Now.Ticks
					ciStockTake.Parameters = ciStockTake.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						'Open connection 
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							'Failed to open the connection
							Throw New Exception(conn.ConnectionError)
						End If

						'Setup command object 
						cmd = New SqlCommand
						With cmd
							.Connection = conn.Conn
							.CommandType = CommandType.StoredProcedure
							.CommandTimeout = ciStockTake.QueryTimeout
							.CommandText = ciStockTake.ProcName
						End With
						' SQLParameters builds new SqlParameter objects on each read, so these are
						' not the ones stored in Parameters. A SqlParameter can belong to only one
						' collection.
						cmd.Parameters.AddRange(ciStockTake.SQLParameters.ToArray)
						'Get everything all the data into a data table
						adapter.SelectCommand = cmd
						' Suspends notifications, index upkeep and constraint checks while Fill
						' loads; they are applied once at EndLoadData.
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()

						'Check to see if we reached the max rows or not
						Dim rowCount As Integer = dt.Rows.Count
						' Fill reads every row and the cap is applied afterwards. With MaxRows 500
						' and 620 rows, the first 500 are kept and IsMaxRows is set. With MaxRows
						' 0, an empty table with the same columns is kept.
						If rowCount > ciStockTake.MaxRows Then
							ciStockTake.IsMaxRows = True
							'Change the contents of dt to reduce size
							dt = If(ciStockTake.MaxRows > 0, dt.AsEnumerable.Take(ciStockTake.MaxRows).CopyToDataTable, dt.Clone())
						End If
						'Save the datatable against cache object 
						ciStockTake.MasterData = dt
						' Cached only after a full load. A failed load is returned uncached, so
						' the next call goes back to the database.
						CacheItemList.Add(ciStockTake)

						'Finished - call finalise routine
						ciStockTake.Finalise(webUserName, startTicks)

					Catch sqlEx As SqlException
						ciStockTake.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
					Catch ex As Exception
						ciStockTake.Finalise(webUserName, startTicks, Nothing, ex)
					Finally
						conn?.CloseConn
						conn.Dispose
						'should always dispose of the adapter object
						adapter.Dispose
					End Try

					If Not ciStockTake.Success Then
						Return ciStockTake
					End If
				End If

				' Runs on cache hits too, so the handler sees a capped result every time one is
				' served.
				If ciStockTake.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(ciStockTake)
				End If
				Return ciStockTake

			Finally
				' Runs on every exit, including cache hits where ShowDALHourGlass was never
				' invoked.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region

#Region "Save"

		Public Function Save(ByVal LocationID As Int32?,
		 ByVal StockTakeID As Int32?,
		 ByVal StockTakeTypeID As Int32?
		 ) As ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try

				parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
				' InputOutput: the procedure writes a StockTakeID back into this parameter, and it
				' becomes ReturnValue.
				parameters.Add(ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.InputOutput, StockTakeID))
				parameters.Add(ParameterHelper.CreateParameter("StockTakeTypeID", SqlDbType.Int, ParameterDirection.Input, StockTakeTypeID))
				Dim procResult As New ProcResult With {
				 .ProcName = "usp_SaveStockTake",
				 .RootName = "StockTake",
				 .Parameters = parameters,
				 .ProcType = Enums.ProcType.SAVE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim startTicks As Long = Date.Now.Ticks
				Dim cmd As SqlCommand
				Try
					'2: Open DB connection 
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						'Failed to open the connection
						Throw New Exception(conn.ConnectionError)
					End If

					'4: Setup command object (sql stored proc command, parameters) 
					cmd = New SqlCommand
					With cmd
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockTake)
						.CommandText = procResult.ProcName
					End With
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' The lookup name carries the @ prefix and must match the name CreateParameter
					' gave. A NULL output is treated as a failed save.
					If cmd.Parameters("@StockTakeID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for StockTakeID")
					Else
						procResult.ReturnValue = DirectCast(cmd.Parameters("@StockTakeID").Value, Integer?)
					End If
					procResult.Finalise(webUserName, startTicks)
				Catch sqlEx As SqlException
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					' In Finally, so the caches are cleared whether the save succeeded or failed.
					CacheExpiry.ExpireSaveRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return procResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region

#Region "Delete"
		Public Function Delete(ByVal StockTakeID As Int32?) As ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try

				parameters.Add(ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))
				Dim procResult As New ProcResult With {
				 .ProcName = "usp_DeleteStockTake",
				 .RootName = "StockTake",
				 .Parameters = parameters,
				 .ProcType = Enums.ProcType.DELETE
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim startTicks As Long = Date.Now.Ticks
				Dim cmd As SqlCommand
				Try
					'2: Open DB connection 
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						'Failed to open the connection
						Throw New Exception(conn.ConnectionError)
					End If

					'4: Setup command object (sql stored proc command, parameters) 
					cmd = New SqlCommand
					With cmd
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteStockTake)
						.CommandText = procResult.ProcName
					End With
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					procResult.Finalise(webUserName, startTicks)
				Catch sqlEx As SqlException
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					' In Finally, so a failed delete also empties the caches.
					CacheExpiry.ExpireDeleteRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return procResult
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region

	End Class
End Namespace
