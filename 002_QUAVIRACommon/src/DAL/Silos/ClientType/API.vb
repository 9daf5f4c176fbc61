Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ClientType
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientType
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheName = "ClientType"
		_appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientTypeID As Integer? = Nothing) As CacheItem
		' This empty item is returned unless a cached item matches. Its missing MasterData is what
		' triggers a database load.
		Dim cacheItem As New CacheItem(ClientTypeID)
		cacheItem.ProcName = "usp_GetClientType"
		cacheItem.RootName = "ClientType"
		cacheItem.RootDisplayName = "ClientType"
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now	'signifies use of this API (particularly ShowHourGlass)
		Try

			'Remove expired cache based on CacheExpiryMins
			Dim removedItem As CacheItem
			For i As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(removedItem) AndAlso removedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removedItem)
			Next
			
			'Find a cache match: Fresh item in the cache for that CacheKey
			Dim cachedItem As CacheItem
			' Items are checked newest-expiry first, so the most recently loaded match is used
			' when several qualify.
			For Each cachedItem In CacheItemList.OrderByDescending (Function (item) item.ExpiryDateTime)
				' A capped item holds only the first MaxRows rows. Filtering it for a different ID
				' could miss rows beyond the cap, so it only serves an identical request.
				If cachedItem.IsMaxRows Then
					'If IsMaxRows item, match only on exact parameters
					If GeneralHelpers.ExactMatch(cachedItem.ClientTypeID, ClientTypeID) Then
						cacheItem = cachedItem
						Exit For
					Else
						Continue For
					End If
				Else
					'If normal item, check for exact match
					If cachedItem.ClientTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ClientTypeID, ClientTypeID) Then
						Continue For
					Else
						cacheItem = cachedItem
						Exit For
					End If
				End If
			Next

			If cacheItem.MasterData Is Nothing Then
				' Tick-based IDs are only unique if two loads never fall in the same tick. If they
				' do, CacheExists still reports True for it.
				cacheItem.CacheItemID = Date.Now.Ticks
				cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientType)
				cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientType)
				cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientType)
				Dim conn As New Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dataTable As New DataTable
				Dim startTicks As Long = Date.Now.Ticks

				cacheItem.Parameters = cacheItem.SQLParameters
				Try
					RENNONOR.ShowDALHourGlass?.Invoke
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
											_appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand() With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cacheItem.QueryTimeout,
						.CommandText = cacheItem.ProcName
					}
					cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
					adapter.SelectCommand = cmd

					dataTable.BeginLoadData()
					adapter.Fill(dataTable)
					dataTable.EndLoadData()

					'Check if maxRows has been exceeded; if so, mark as IsMaxRows and save MaxRows number of records to MasterData
					Dim grossRowCount = dataTable.Rows.Count
					' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
					' the first 500 rows are kept. With MaxRows 0, an empty table with the same
					' columns is kept.
					If grossRowCount > cacheItem.MaxRows Then
						cacheItem.IsMaxRows = true
						'Remove excess rows from dataset
						dataTable = If(cacheItem.MaxRows > 0, dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dataTable.Clone())
					End If

					cacheItem.MasterData = dataTable
					'Add this new cache item
					CacheItemList.Add(cacheItem)
					cacheItem.Finalise(webUserName, startTicks)

				Catch ex As SqlException
					cacheItem.Finalise(webUserName, startTicks, sqlException:=ex)
				Catch ex As Exception
					cacheItem.Finalise(webUserName, startTicks, exception:=ex)
				Finally
					conn?.CloseConn
					conn.Dispose
					adapter.Dispose
				End Try
				' A failed load returns the item with its error, without ApplyLinq filtering.
				If cacheItem.Success = False Then Return cacheItem
			End If

			' The handler fires on every return of a capped item, including cache hits.
			If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
			Return cacheItem.ApplyLinq(ClientTypeID)
        Finally
            ' Runs on cache hits too, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    Public Function Save(ClientTypeID As Integer?, ClientTypeName As String, DepartmentCode As Integer?, MarginFloorPercent As Decimal?, NominalCode As String, ParentClientTypeID As Integer?, PromotionText As String, MarginInclDeliveryFloorPercent As Decimal?) As ProcResult
        Dim sqlParameters = New List (Of SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now	'signifies use of this API (particularly ShowHourGlass)
		Try
			'Create SQL parameters
			sqlParameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ClientTypeID))
			sqlParameters.Add(ParameterHelper.CreateParameter("ClientTypeName", SqlDbType.VarChar, ParameterDirection.Input, ClientTypeName))
			sqlParameters.Add(ParameterHelper.CreateParameter("DepartmentCode", SqlDbType.Int, ParameterDirection.Input, DepartmentCode))
			sqlParameters.Add(ParameterHelper.CreateParameter("MarginFloorPercent", SqlDbType.Decimal, ParameterDirection.Input, MarginFloorPercent))
			sqlParameters.Add(ParameterHelper.CreateParameter("NominalCode", SqlDbType.VarChar, ParameterDirection.Input, NominalCode))
			sqlParameters.Add(ParameterHelper.CreateParameter("ParentClientTypeID", SqlDbType.Int, ParameterDirection.Input, ParentClientTypeID))
			sqlParameters.Add(ParameterHelper.CreateParameter("PromotionText", SqlDbType.VarChar, ParameterDirection.Input, PromotionText))
			sqlParameters.Add(ParameterHelper.CreateParameter("MarginInclDeliveryFloorPercent", SqlDbType.Decimal, ParameterDirection.Input, MarginInclDeliveryFloorPercent))
			Dim procResult = New ProcResult() With {
                            .ProcName = "usp_SaveClientType",
                            .RootName = "ClientType",
                            .Parameters = sqlParameters,
                            .ProcType = DAL.Constants.Enums.ProcType.SAVE
                        }

			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
										_appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					Throw New Exception(conn.ConnectionError)
				End If
				cmd = New SqlCommand() With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientType),
					.CommandText = procResult.ProcName
				}

				cmd.Parameters.AddRange(sqlParameters.ToArray)
				cmd.ExecuteNonQuery()
				'Don't rely upon Return Values, assign direct from the output parameter instead
				If cmd.Parameters("@ClientTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientTypeID")
				procResult.ReturnValue = cmd.Parameters("@ClientTypeID").Value

				procResult.Finalise(webUserName, startTicks)

			Catch sqlEx As SqlException
				procResult.Finalise(webUserName, startTicks, sqlException:=sqlEx)
			Catch ex As Exception
				procResult.Finalise(webUserName, startTicks, exception:=ex)
			Finally
				' Runs in Finally, so caches are expired even when the save fails.
				CacheExpiry.ExpireSaveRelatedCache
				conn?.CloseConn
				conn.Dispose
			End Try

			Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
