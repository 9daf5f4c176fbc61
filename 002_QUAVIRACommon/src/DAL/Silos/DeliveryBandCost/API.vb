' Reads, saves and deletes DeliveryBandCost data through stored procedures, caching fetched tables
' per API instance and per DeliveryMethodID. Get drops expired entries, then looks for an
' unexpired entry whose DeliveryMethodID matches the request, and queries the database only when
' none matches; each successful read joins the cache under its own Ticks-based ID. Save sends all
' four values and reads DeliveryBandCostID back, while Delete sends only that ID; both pass
' database errors to ProcResult.Finalise and then call the CacheExpiry hooks. Every method resets
' RENNONOR.LastActivityDateTime and raises HideDALHourGlass as it leaves.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryBandCost

Public Class API

#Region " Props "

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Holds every cached fetch for this instance, whatever its DeliveryMethodID; Get may replace
	''' it with a filtered copy that leaves out expired entries.
	''' </summary>
	Friend Property CacheItemList() As BlockingCollection(Of DeliveryBandCost.CacheItem) = New BlockingCollection(Of DeliveryBandCost.CacheItem)

	Friend Property CacheName() As String = "DeliveryBandCost"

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
	''' Leaving DeliveryMethodID as Nothing still acts as a filter value: the cache search compares
	''' it with ExactMatch like any other.
	''' </summary>
	Public Function [Get](Optional ByVal DeliveryMethodID As Integer? = Nothing) As DeliveryBandCost.CacheItem
		Dim cacheItem As DeliveryBandCost.CacheItem
		' The new item is built from the requested DeliveryMethodID, and the search below compares
		' each entry's DeliveryMethodID with the request.
		Dim newCacheItem = New DeliveryBandCost.CacheItem(DeliveryMethodID)

		newCacheItem.ProcName = "usp_GetDeliveryBandCost"
		newCacheItem.RootName = "DeliveryBandCost"
		newCacheItem.RootDisplayName = "DeliveryBandCost"

		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			' Date.Now is read once for the test and again for the filter, so items expiring
			' between the two reads are dropped too.
			If CacheItemList.Any(Function(item) item.ExpiryDateTime <= Date.Now) Then
				CacheItemList = New BlockingCollection(Of DeliveryBandCost.CacheItem)(New ConcurrentQueue(Of DeliveryBandCost.CacheItem)(CacheItemList.Where(Function(item) item.ExpiryDateTime > Date.Now)))
			End If
			' Entries are tried from latest to earliest ExpiryDateTime, so among several matches
			' the one expiring last wins; with no match the fresh item stays.
			For Each cacheitem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' Both branches run the same ExactMatch test, so IsMaxRows does not change which
				' entry is picked; a truncated entry is reused only for the same filter.
				If cacheitem.IsMaxRows Then
					If GeneralHelpers.ExactMatch(cacheitem.DeliveryMethodID, DeliveryMethodID) Then
						newCacheItem = cacheitem
						Exit For
					End If
				Else
					'This cache is not max rows, so only accept if the criteria matches the request exactly!
					If GeneralHelpers.ExactMatch(cacheitem.DeliveryMethodID, DeliveryMethodID) Then
						newCacheItem = cacheitem
						Exit For
					End If
				End If
			Next

			' MasterData is assigned just before an item is cached, so a matching entry skips the
			' query.
			If newCacheItem.MasterData Is Nothing Then
				newCacheItem.CacheItemID = Date.Now.Ticks
				'get query timeout from primefacts
				newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryBandCost)
				newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryBandCost)
				newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryBandCost)

				'Execute proc
				Dim conn As New Connection
				Dim cmd As SqlClient.SqlCommand
				Dim adapter As New SqlClient.SqlDataAdapter
				Dim dbTable As New DataTable
				Dim startTicks As Long = Date.Now.Ticks

				newCacheItem.Parameters = newCacheItem.SQLParameters

				Try
					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open is raised as an exception so that ConnectionError reaches
					' Finalise through the general Catch.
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
					' the same columns is kept.
					If RowCount > newCacheItem.MaxRows Then
						'We have more rows than max! Extract the max no. rows and set Ismaxrows flag
						newCacheItem.IsMaxRows = True
						' The MaxRows > 0 guard means CopyToDataTable always gets at least one
						' row, since RowCount already exceeds MaxRows; a negative MaxRows also
						' takes the Clone path.
						dbTable = If(newCacheItem.MaxRows > 0, (From row In dbTable.AsEnumerable.Take(newCacheItem.MaxRows)).CopyToDataTable, dbTable.Clone())
					End If

					newCacheItem.MasterData = dbTable
					' The item is cached before Finalise runs and is reused by later calls with a
					' matching DeliveryMethodID until it expires.
					CacheItemList.Add(newCacheItem)

					newCacheItem.Finalise(webUserName, startTicks)

				Catch ex As SqlClient.SqlException
					' SqlException goes in the fifth argument and other exceptions in the fourth;
					' nothing is rethrown, so callers must check Success.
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

			' Also reached on cache hits, so a truncated entry raises HandleDALIsMaxRows each time
			' it is returned.
			If newCacheItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
			End If

			Return newCacheItem

		Finally
			' Raised on cache hits too, where ShowDALHourGlass was not.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' All four values go to the proc as given; only DeliveryBandCostID is read back, into
	''' result.ReturnValue.
	''' </summary>
	Public Function Save(ByVal BandCost As Decimal?, ByVal DeliveryBandCostID As Integer?, ByVal DeliveryMethodID As Integer?, ByVal MaxItemQty As Integer?) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now

		Try
			parameters.Add(ParameterHelper.CreateParameter("BandCost", SqlDbType.Money, ParameterDirection.Input, BandCost))
			' InputOutput lets the proc send back the DeliveryBandCostID it used, which is read
			' after ExecuteNonQuery.
			parameters.Add(ParameterHelper.CreateParameter("DeliveryBandCostID", SqlDbType.Int, ParameterDirection.InputOutput, DeliveryBandCostID))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))
			parameters.Add(ParameterHelper.CreateParameter("MaxItemQty", SqlDbType.Int, ParameterDirection.Input, MaxItemQty))

			Dim result As New ProcResult
			result.ProcName = "usp_SaveDeliveryBandCost"
			result.RootName = "DeliveryBandCost"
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
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDeliveryBandCost)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()
				' A DBNull ID becomes an exception that the general Catch passes to Finalise, so
				' the caller still gets result instead of the exception.
				If cmd.Parameters("@DeliveryBandCostID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for DeliveryBandCostID")
				Else
					result.ReturnValue = CType(cmd.Parameters("@DeliveryBandCostID").Value, Integer?)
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
	''' DeliveryBandCostID is sent as input only and nothing is read back, so result.ReturnValue is
	''' not assigned here.
	''' </summary>
	Public Function Delete(ByVal DeliveryBandCostID As Integer?) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		'Reset inactivity timer
		RENNONOR.LastActivityDateTime = Date.Now

		Try
			parameters.Add(ParameterHelper.CreateParameter("DeliveryBandCostID", SqlDbType.Int, ParameterDirection.Input, DeliveryBandCostID))

			Dim result As New ProcResult
			result.ProcName = "usp_DeleteDeliveryBandCost"
			result.RootName = "DeliveryBandCost"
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
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDeliveryBandCost)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks)

			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, , , ex)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)
			Finally
			' This runs even when the delete failed. A throw here would escape before result is
			' returned.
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
