Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.ProductTagItem
''' <summary>
''' Reads, saves and deletes product tag links through stored procedures, and caches read results
''' per ProductID.
''' </summary>
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' BlockingCollection lets several threads add and take cache entries without extra locking.
	''' </summary>
	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ProductTagItem"

	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Returns an unexpired cached entry matching ProductID, or else runs the proc and caches the
	''' rows. Failures come back inside the item rather than being thrown.
	''' </summary>
	Public Function [Get](
			Optional ByVal ProductID As Integer? = Nothing
		) As CacheItem

		'Instantiate default cache item
		Dim defaultItem As New CacheItem(ProductID)
		defaultItem.ProcName = "usp_GetProductTagItem"
		defaultItem.RootName = "ProductTagItem"
		defaultItem.RootDisplayName = "ProductTagItem"

		Dim webUserName As String = Nothing
		Dim startTicks As Long

		'**********************************************************************************
		'** Check to see if required data has been cached and return if it has
		'**********************************************************************************

		RENNONOR.LastActivityDateTime = DateTime.Now

		' The Finally hides the hourglass on every exit, including cache hits where it was never
		' shown.
		Try
			'Get data from cache if it exists, else from the database, then add to the cache
			'Delete any expired cached data in this silo
			For n As Integer = CacheItemList.Count To 1 Step -1
				Dim ci As CacheItem = Nothing
				If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > Date.Now Then CacheItemList.Add(ci)
			Next

			'Check for matching cache data
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				' Entries are walked newest expiry first, so the freshest match wins whether or
				' not it was truncated to MaxRows.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.ProductID,ProductID) Then
						defaultItem = item
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(item.ProductID,ProductID) Then
						defaultItem = item
						Exit For
					End If
				End If
			Next

			'If there was no matching cache data, so get the data from the db
			If defaultItem.MasterData Is Nothing Then

				' Ticks serve as the cache ID, which ties the ID to the creation time.
				defaultItem.CacheItemID = DateTime.Now.Ticks
				defaultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductTagItem)
				defaultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductTagItem)
				defaultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductTagItem)

				Dim conn As New Connection

				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dt As New DataTable

				'Time the proc
				startTicks = DateTime.Now.Ticks
				' SQLParameters builds a fresh list on every read, so the command below gets its
				' own SqlParameter objects. A SqlParameter can belong to only one collection.
				defaultItem.Parameters = defaultItem.SQLParameters

				Try

					'Put an hourglass on the screen
					RENNONOR.ShowDALHourGlass?.Invoke()

					'Open the connection
					If Not conn.OpenConn(
							_appDbCredentials.Server,
							_appDbCredentials.Database,
							_appDbCredentials.UserName,
							_appDbCredentials.Password
						) Then
						Throw New Exception(conn.ConnectionError)
					End If

					'Init the sql command and add the parameters
					cmd = New SqlCommand
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = defaultItem.QueryTimeout
					cmd.CommandText = defaultItem.ProcName
					cmd.Parameters.AddRange(defaultItem.SQLParameters.ToArray)

					'Execute the command and place the results into a DataTable. If there are results
					'then pick them up into the reader
					adapter.SelectCommand = cmd
					' BeginLoadData suspends notifications, index upkeep and constraints during
					' Fill. EndLoadData turns them back on and can throw if rows break a
					' constraint.
					dt.BeginLoadData()
					adapter.Fill(dt)
					dt.EndLoadData()

					'Check for max rows and take only the top x rows
					If dt.Rows.Count > defaultItem.MaxRows Then
						defaultItem.IsMaxRows = True
						' With MaxRows 500 and 620 rows returned, the first 500 rows are kept in
						' proc order and the entry is flagged. A null MaxRows makes the comparison
						' False, so nothing is cut.
						dt = (From row As DataRow In dt Take defaultItem.MaxRows.Value).CopyToDataTable
					End If

					' Only a completed fetch reaches the Add below, so errors are never cached.
					defaultItem.MasterData = dt

					'Add this data to the cache for future use
					CacheItemList.Add(defaultItem)

					'Finalise proc result
					defaultItem.Finalise(webUserName,startTicks,Nothing,Nothing,Nothing,False)

				Catch sqlEx As SqlException
					' SqlException is caught first so it lands in its own argument of Finalise.
					defaultItem.Finalise(webUserName,startTicks,Nothing,Nothing,sqlEx,False)
				Catch ex As Exception
					defaultItem.Finalise(webUserName,startTicks,Nothing,ex,Nothing,False)
				Finally
					' Runs on success and on failure so the connection is always closed.
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try

				'If the proc failed return the result with the error log messages
				If Not defaultItem.Success Then
					' A failed result is neither cached nor passed to the max-rows handler.
					Return defaultItem
				End If

			End If

			' Also fires on cache hits, because IsMaxRows is kept on the stored entry.
			If defaultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(defaultItem)

			Return defaultItem

		Finally

			'Take the hourglass off the screen
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

	''' <summary>
	''' ProductTagID is InputOutput, and the value the proc writes back becomes ReturnValue.
	''' </summary>
	Public Function Save(
			ByVal ProductID As Integer?,
			ByVal ProductTagID As Integer?,
			ByVal SortOrder As Integer?
		) As ProcResult

		'Init the result object
		Dim parameters As New List(Of SqlParameter)
		Dim result As ProcResult
		Dim webUserName As String = Nothing
		Dim startTicks As Long

		'Set last activity time
		RENNONOR.LastActivityDateTime = DateTime.Now

		'Put a try block around everthing so we can be sure the hour glass will be taken off the screen
		Try
			'Parameters
			parameters.Add(ParameterHelper.CreateParameter("ProductID",Data.SqlDbType.Int,Data.ParameterDirection.Input,ProductID))
			parameters.Add(ParameterHelper.CreateParameter("ProductTagID",Data.SqlDbType.Int,Data.ParameterDirection.InputOutput,ProductTagID))
			parameters.Add(ParameterHelper.CreateParameter("SortOrder",Data.SqlDbType.Int,Data.ParameterDirection.Input,SortOrder))

			'The result obj holds all the info about the db proc
			result = New ProcResult() With {
				.ProcName = "usp_SaveProductTagItem",
				.RootName = "ProductTagItem",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.SAVE
			}

			'Put an hourglass on the screen
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection, cmd As SqlCommand

			'Time the proc
			startTicks = DateTime.Now.Ticks

			' The Finally below clears the related caches even when the command fails or the
			' connection never opens.
			Try
				If Not conn.OpenConn(
						_appDbCredentials.Server,
						_appDbCredentials.Database,
						_appDbCredentials.UserName,
						_appDbCredentials.Password
					) Then
					Throw New Exception(conn.ConnectionError)
				End If

				'Add the parameters to the cmd object
				cmd = New SqlCommand
				cmd.Connection = conn.Conn
				cmd.CommandType = Data.CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductTagItem)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				'Execute the command
				cmd.ExecuteNonQuery()

				' A DBNull output is recorded as a failure through Finalise rather than escaping
				' to the caller.
				If cmd.Parameters("@ProductTagID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ProductTagID")
				Else
					result.ReturnValue = CType(cmd.Parameters("@ProductTagID").Value,Integer?)
				End If

				result.Finalise(webUserName,startTicks,Nothing,Nothing,Nothing,False)
			Catch sqlEx As SqlException
				result.Finalise(webUserName,startTicks,Nothing,Nothing,sqlEx,False)
			Catch ex As Exception
				result.Finalise(webUserName,startTicks,Nothing,ex,Nothing,False)
			Finally
				'Expire any cached data which could have been affected by the Save
				CacheExpiry.ExpireSaveRelatedCache()

				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			'Return any new data added during the save
			Return result

		Finally
			'Take the hourglass off the screen
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Both IDs are input only, so nothing is read back and ReturnValue is left unset.
	''' </summary>
	Public Function Delete(
			ByVal ProductID As Integer?,
			ByVal ProductTagID As Integer?
		) As ProcResult

		'Init the result object
		Dim parameters As New List(Of SqlParameter)
		Dim result As ProcResult
		Dim webUserName As String = Nothing
		Dim startTicks As Long

		'Set last activity time
		RENNONOR.LastActivityDateTime = DateTime.Now

		'Put a try block around everthing so we can be sure the hour glass will be taken off the screen
		Try
			'Parameters
			parameters.Add(ParameterHelper.CreateParameter("ProductID",Data.SqlDbType.Int,Data.ParameterDirection.Input,ProductID))
			parameters.Add(ParameterHelper.CreateParameter("ProductTagID",Data.SqlDbType.Int,Data.ParameterDirection.Input,ProductTagID))

			'The result obj holds all the info about the db proc
			result = New ProcResult() With {
				.ProcName = "usp_DeleteProductTagItem",
				.RootName = "ProductTagItem",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.DELETE
			}

			'Put an hourglass on the screen
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection, cmd As SqlCommand

			'Time the proc
			startTicks = DateTime.Now.Ticks

			' The Finally below clears the related caches whether or not the delete succeeded.
			Try
				'Open the connection
				If Not conn.OpenConn(
						_appDbCredentials.Server,
						_appDbCredentials.Database,
						_appDbCredentials.UserName,
						_appDbCredentials.Password
					) Then
					Throw New Exception(conn.ConnectionError)
				End If

				'Add the parameters to the cmd object
				cmd = New SqlCommand
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductTagItem)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				'Execute the command
				cmd.ExecuteNonQuery()

				result.Finalise(webUserName,startTicks,Nothing,Nothing,Nothing,False)
			Catch sqlEx As SqlException
				result.Finalise(webUserName,startTicks,Nothing,Nothing,sqlEx,False)
			Catch ex As Exception
				result.Finalise(webUserName,startTicks,Nothing,ex,Nothing,False)
			Finally
				'Expire any cached data which could have been affected by the Delete
				CacheExpiry.ExpireDeleteRelatedCache()

				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			'Return any new data added during the delete
			Return result

		Finally
			'Take the hourglass off the screen
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace
