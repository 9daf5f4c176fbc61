' Looks up a database user by composite user name through an in-memory cache filled from
' usp_Permissions_GetDBUser_ByUserName. Each call to Get first drops expired items, then takes the
' newest cached item whose name matches. Only on a miss does it open a connection, run the
' procedure, trim the rows to the configured maximum and add the new item to CacheItemList.
' Finalise records each query's outcome on the item. A failed query's item is returned at once and
' is not cached, and the hourglass hide callback runs on every exit.
Namespace DAL.Silos.DBUser_ByUserName

	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "DBUser_ByUserName"

		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item As CacheItem In Me.CacheItemList _
						Where item.CacheItemID = id) _
						.Any()
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional CompositeUserName As String = Nothing) As CacheItem
			Dim resultCacheItem As CacheItem = Nothing
			Dim userCacheItem As New CacheItem(CompositeUserName) With {
				.ProcName = "usp_Permissions_GetDBUser_ByUserName",
				.RootName = "DBUser_ByUserName",
				.RootDisplayName = "DBUser_ByUserName"
			}
			Dim webUserName As String = Nothing
			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try
				' Delete expired cache items
				For i As Integer = 1 To Me.CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
				Next
				' Find most recent match
				For Each userCI As CacheItem In (From userCI_ As CacheItem In Me.CacheItemList _
											Order By userCI_.ExpiryDateTime Descending)
					' An overflowed item holds only part of its rows, so it is matched with
					' ExactMatch instead of plain string equality.
					If userCI.IsMaxRows Then
						If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(userCI.CompositeUserName, CompositeUserName) Then
							userCacheItem = userCI
							Exit For
						End If
					ElseIf userCI.CompositeUserName = CompositeUserName Then
						userCacheItem = userCI
						Exit For
					End If
				Next
				' A cache hit already has MasterData, so only a new item reaches the query. The
				' hit is returned as the same shared instance.
				If userCacheItem.MasterData Is Nothing Then
					' Carry out database query to refresh cache
					userCacheItem.CacheItemID = Date.Now.Ticks
					userCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)

					userCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)

					userCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)

					Dim conn As New Framework.Connection
					Dim cmd As SqlClient.SqlCommand
					Dim adapter As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim startTicks As Long = Date.Now.Ticks
					userCacheItem.Parameters = userCacheItem.SQLParameters
					Try
						QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw (New Exception(conn.ConnectionError))
						End If
						cmd = New SqlClient.SqlCommand
						cmd.Connection = conn.Conn
						cmd.CommandType = CommandType.StoredProcedure
						cmd.CommandTimeout = userCacheItem.QueryTimeout
						cmd.CommandText = userCacheItem.ProcName
						cmd.Parameters.AddRange(userCacheItem.SQLParameters.ToArray)
						adapter.SelectCommand = cmd
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()
						' Check for cache overflow
						If dt.Rows.Count > userCacheItem.MaxRows Then
							userCacheItem.IsMaxRows = True
							dt = (From row As DataRow In dt _
									Take userCacheItem.MaxRows.Value) _
									.CopyToDataTable
						End If
						userCacheItem.MasterData = dt
						' The Add comes after Fill and before Finalise, so any exception skips it
						' and failed results are never cached.
						Me.CacheItemList.Add(userCacheItem)
						userCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
					Catch sqlEx As SqlClient.SqlException
						userCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
					Catch ex As Exception
						userCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						adapter?.Dispose()
					End Try
					If Not userCacheItem.Success Then
						Return userCacheItem
					End If
				End If
				If userCacheItem.IsMaxRows Then
					QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(userCacheItem)
				End If
				resultCacheItem = userCacheItem
			Finally
				QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
			Return resultCacheItem
		End Function

	End Class

	Public Class CacheExpiry

	End Class

End Namespace
