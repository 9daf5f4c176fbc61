' Serves CommType rows for one client invoice summary from an in-memory cache and falls back to
' usp_GetCommType_ByClientInvoiceSummary. Get purges expired entries from CacheItemList, then
' looks for a surviving entry whose ClientInvoiceSummaryID passes ExactMatch against the request.
' On a miss it runs the procedure with that ID, trims the result to MaxRows, caches the item and
' calls Finalise. Entries for different IDs share the one list, and CacheExists checks IDs against
' it. RENNONOR hooks show and hide an hour glass and receive truncated items.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Linq
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.CommType_ByClientInvoiceSummary

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Holds entries for every requested ClientInvoiceSummaryID together; Get tells them apart
		''' by that ID.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "CommType_ByClientInvoiceSummary"
		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Dim count As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
				Return (count > 0)
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function [Get](
													Optional ClientInvoiceSummaryID As Integer? = Nothing
													) As CacheItem

			' The requested ID is stored on the new item so its SQLParameters carry it to the
			' procedure and later lookups can match it.
			Dim cacheitem As New CacheItem(ClientInvoiceSummaryID)
			cacheitem.ProcName = "usp_GetCommType_ByClientInvoiceSummary"
			cacheitem.RootName = "CommType_ByClientInvoiceSummary"
			cacheitem.RootDisplayName = "CommType_ByClientInvoiceSummary"
			Dim webUserName As String = Nothing
			' Set on every call, whether the data comes from the cache or the database.
			RENNONOR.LastActivityDateTime = Date.Now


			Try
				'delete all items from the cache where expiry date is < now
				For n As Integer = 1 To CacheItemList.Count
					Dim removeditem As CacheItem = Nothing
					' Leaves the purge early if the collection is emptied before the bound is
					' reached. The bound is read once, so each starting item is checked once.
					If Not CacheItemList.TryTake(removeditem) Then Exit For
					' Unexpired items return to the end of the queue; expired ones stay removed.
					If removeditem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(removeditem)
				Next

				'find the latest (in date) cache item not deleted above
				For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
					' Both branches apply the same ExactMatch test, so IsMaxRows does not change
					' which item is chosen. The first match in descending ExpiryDateTime order,
					' the one expiring last, is reused.
					If item.IsMaxRows Then
						If item.ClientInvoiceSummaryID.ExactMatch(ClientInvoiceSummaryID) Then
							cacheitem = item
							Exit For
						End If
					Else
						If Not item.ClientInvoiceSummaryID.ExactMatch(ClientInvoiceSummaryID) Then Continue For
						cacheitem = item
						Exit For
					End If

				Next

				'if record not found in cache then go to database
				If cacheitem.MasterData Is Nothing Then

					'populate expiry date before executing the query
					cacheitem.CacheItemID = DateTime.Now.Ticks
					cacheitem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCommType_ByClientInvoiceSummary)
					cacheitem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCommType_ByClientInvoiceSummary)
					cacheitem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCommType_ByClientInvoiceSummary)
					Dim conn As New Connection
					Dim sqlCommand As SqlCommand
					Dim sqlDataAdapter As New SqlDataAdapter
					Dim dataTable As New DataTable
					Dim startTicks As Long = DateTime.Now.Ticks

					' Keeps the ClientInvoiceSummaryID parameter set on the item; the command
					' receives a separately built list below.
					cacheitem.Parameters = cacheitem.SQLParameters
					Try

						' Shown only on the database path; the outer Finally hides it on every
						' exit.
						RENNONOR.ShowDALHourGlass?.Invoke()

						'Get data from database
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						sqlCommand = New SqlCommand
						With cacheitem
							With sqlCommand
								.Connection = conn.Conn
								.CommandType = CommandType.StoredProcedure
								.CommandTimeout = cacheitem.QueryTimeout
								.CommandText = cacheitem.ProcName
							End With
						End With
						sqlCommand.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
						sqlDataAdapter.SelectCommand = sqlCommand
						dataTable.BeginLoadData()
						sqlDataAdapter.Fill(dataTable)
						dataTable.EndLoadData()
						Dim recordCount As Integer = dataTable.Rows.Count
						If recordCount > cacheitem.MaxRows Then
							cacheitem.IsMaxRows = True
							' 1,500 rows with MaxRows 1,000 keeps the first 1,000. MaxRows of 0 or
							' less keeps an empty table with the same columns.
							dataTable = If(cacheitem.MaxRows.Value > 0, dataTable.AsEnumerable.Take(cacheitem.MaxRows.Value).CopyToDataTable, dataTable.Clone())
						End If
						cacheitem.MasterData = dataTable
						' Cached under the requested ID, so a later Get with a matching ID reuses
						' it until it expires.
						CacheItemList.Add(cacheitem)
						cacheitem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)


					Catch sqlException As SqlClient.SqlException

						' SQL errors are passed to Finalise as the fifth argument; other
						' exceptions go in as the fourth.
						cacheitem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlException, False)

					Catch ex As Exception

						cacheitem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

					Finally
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						sqlDataAdapter.Dispose()
					End Try

					' A failed fetch returns here without calling the max-rows handler.
					If Not cacheitem.Success Then Return cacheitem

				End If

				' Fires for cached and newly fetched items alike whenever the item was truncated.
				If cacheitem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
				Return cacheitem

			Finally

				' Runs on every return, including cache hits where the hour glass was never shown.
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try
		End Function

	End Class
End Namespace
