' Reads, saves and deletes DBWebCacheExpiry data through stored procedures, keeping fetched tables
' in an in-memory cache owned by each API instance. Get drops expired entries, reuses the one that
' expires last, and runs the query only when nothing is left; a successful fill is added to the
' cache. Save and Delete each open their own connection from the credentials given to the
' constructor, pass database errors to ProcResult.Finalise, and then call the CacheExpiry hooks.
' Every public method stamps RENNONOR.LastActivityDateTime first and raises HideDALHourGlass as it
' leaves.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBWebCacheExpiry

Public Class API

#Region " Props "

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Shared by every Get on this instance; Get may swap in a new collection holding only
	''' unexpired items, so a reference taken earlier can point at the old one.
	''' </summary>
	Friend Property CacheItemList() As BlockingCollection(Of DBWebCacheExpiry.CacheItem) = New BlockingCollection(Of DBWebCacheExpiry.CacheItem)

	Friend Property CacheName() As String = "DBWebCacheExpiry"

	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			' IDs are the Ticks value taken when the fetch started.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

	''' <summary>
	''' Returns a cached item when an unexpired one exists, otherwise a freshly queried one; when
	''' Finalise reports failure the item is returned at once, before the max-rows handler.
	''' </summary>
	Public Function [Get]() As DBWebCacheExpiry.CacheItem
		Dim cacheItem As DBWebCacheExpiry.CacheItem
		Dim newCacheItem = New DBWebCacheExpiry.CacheItem

		newCacheItem.ProcName = "usp_System_GetDBWebCacheExpiry"
		newCacheItem.RootName = "DBWebCacheExpiry"
		newCacheItem.RootDisplayName = "DBWebCacheExpiry"

		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' The collection is rebuilt only when something has expired; the test and the filter
			' read Date.Now separately, so an item expiring between the two reads is dropped as
			' well.
			If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
				CacheItemList = New BlockingCollection(Of DBWebCacheExpiry.CacheItem)(New ConcurrentQueue(Of DBWebCacheExpiry.CacheItem)(CacheItemList.Where(Function(item) item.ExpiryDateTime > Date.Now)))
			End If
			' There are no request criteria here, so the entry with the latest ExpiryDateTime is
			' taken outright; an empty cache leaves the new item in place.
			For Each cacheitem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				newCacheItem = cacheitem
				Exit For
			Next

			' MasterData is assigned just before an item is added to the cache, so a cache hit
			' skips the query and the new item goes on to fetch.
			If newCacheItem.MasterData Is Nothing Then
				newCacheItem.CacheItemID = Date.Now.Ticks
				'get query timeout from primefacts
				newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
				newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
				newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)

				'Execute proc
				Dim conn As New Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As New SqlClient.SqlDataAdapter
				Dim dbTable As New DataTable
				Dim startTicks As Long = Date.Now.Ticks

				' Each read of SQLParameters builds a new empty list, so Parameters and the
				' command get separate lists with no parameters in either.
				newCacheItem.Parameters = newCacheItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception so the general Catch hands
					' ConnectionError to Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlClient.SqlCommand()
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = newCacheItem.QueryTimeout
					cmd.CommandText = newCacheItem.ProcName
					cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray())
					adapter.SelectCommand = cmd

					dbTable.BeginLoadData()
					adapter.Fill(dbTable)
					dbTable.EndLoadData()

					Dim RowCount As Integer = dbTable.Rows.Count

					' For example, with MaxRows 500 and 620 rows back, the first 500 rows are kept
					' and IsMaxRows is set. With MaxRows 0 and any rows back, an empty table with
					' the same columns is kept and IsMaxRows is set.
					If RowCount > newCacheItem.MaxRows Then
						'We have more rows than max! Extract the max no. rows and set Ismaxrows flag
						newCacheItem.IsMaxRows = True
						Dim limitedTable As DataTable = dbTable.Clone()
						dbTable.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable(limitedTable, LoadOption.OverwriteChanges)
						dbTable = limitedTable
					End If

					newCacheItem.MasterData = dbTable
					' The item joins the cache before Finalise runs, and later Get calls reuse it
					' until its ExpiryDateTime passes.
					CacheItemList.Add(newCacheItem)

					newCacheItem.Finalise(webUserName, startTicks)

				Catch ex As SqlClient.SqlException
					' SqlException goes in the fifth argument and any other exception in the
					' fourth; neither is rethrown, so callers must check Success.
					newCacheItem.Finalise(webUserName, startTicks, , , ex)
				Catch ex As Exception
					newCacheItem.Finalise(webUserName, startTicks, , ex)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try


				'If not a success then dont bother getting the data
				If Not newCacheItem.Success Then
					Return newCacheItem
				End If


			End If

			' Reached for cache hits as well, so a truncated cached table raises
			' HandleDALIsMaxRows on every Get that returns it.
			If newCacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
			End If

			Return newCacheItem

		Finally
			' Raised on cache hits too, where ShowDALHourGlass was never raised.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Public Function Save(ByVal ProcID As Integer?) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now

		Try
			' ProcID is sent InputOutput so the proc's value comes back into result.ReturnValue.
			parameters.Add(ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.InputOutput, ProcID))

			Dim result As New ProcResult
			result.ProcName = "usp_System_SaveDBWebCacheExpiry"
			result.RootName = "DBWebCacheExpiry"
			result.Parameters = parameters
			result.ProcType = Constants.Enums.ProcType.SAVE

			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim cmd As SqlClient.SqlCommand
			Dim startTicks As Long = Date.Now.Ticks
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd = New SqlClient.SqlCommand()
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveDBWebCacheExpiry)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()
				' A DBNull output is turned into an exception that the general Catch passes to
				' Finalise, so result is still returned instead of the exception escaping.
				If cmd.Parameters("@ProcID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ProcID")
				Else
					result.ReturnValue = CType(cmd.Parameters("@ProcID").Value, Integer?)
				End If

				result.Finalise(webUserName, startTicks)

			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, , , ex)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)
			Finally
			' This runs even when the save failed. A throw here would escape before result is returned.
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
	''' Same flow as Save, but the proc gets no parameters and no value is read back.
	''' </summary>
	Public Function Delete() As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now

		Try
			Dim result As New ProcResult
			result.ProcName = "usp_System_DeleteDBWebCacheExpiry"
			result.RootName = "DBWebCacheExpiry"
			result.Parameters = parameters
			result.ProcType = Constants.Enums.ProcType.DELETE

			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim cmd As SqlClient.SqlCommand
			Dim startTicks As Long = Date.Now.Ticks
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd = New SqlClient.SqlCommand()
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_DeleteDBWebCacheExpiry)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks)

			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, , , ex)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)
			Finally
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
