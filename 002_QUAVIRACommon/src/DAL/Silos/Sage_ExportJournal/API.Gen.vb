Imports System.Data.SqlClient
Imports System.Data
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Sage_ExportJournal
	''' <summary>
	''' Loads journal export rows with usp_GetSage_ExportJournal and serves them from memory until
	''' their expiry time passes.
	''' </summary>
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Sage_ExportJournal"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		' cache exists?
		Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property

		Public Function [Get]() As CacheItem

			' --- Start of user code

			' --- End of user code
			Dim item As New CacheItem
			item.ProcName = "usp_GetSage_ExportJournal" ' ProcName for Exec
			item.RootName = "Sage_ExportJournal" ' RootName for Caching (no aliases used)
			item.RootDisplayName = "Sage_ExportJournal" '--- Start of user code - RootDisplayName

			' common properties
			RENNONOR.LastActivityDateTime = Date.Now

			Dim webUserName As String = Nothing

			' The Finally hides the hourglass on every return, including a cache hit where it was
			' never shown.
			Try
				'# remove expired cache 
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				'# get latest cache in case nothing is returned yet (so it doesn't attempt to hit DAL above again)
				For Each cacheItem1 As CacheItem In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)
					item = cacheItem1
					Exit For
				Next

				'# check data exists in memory - otherwise execute
				If item.MasterData Is Nothing Then

					'do sql stuff, build a data table and load it into the cache
					item.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row limit all come from the same settings entry.
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSage_ExportJournal)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSage_ExportJournal)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSage_ExportJournal)

					' execute ....
					Dim conn As New Framework.Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dt As New DataTable
					Dim startTicks As Int64 = Date.Now.Ticks

					' setup parameters (master and detail if they exist)
					item.Parameters = item.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With { _
								.Connection = conn.Conn, _
								.CommandType = CommandType.StoredProcedure, _
								.CommandTimeout = item.QueryTimeout, _
								.CommandText = item.ProcName
								}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)

						' execute stored proc using data adapter
						adapter.SelectCommand = cmd

						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()

						Dim rowCount As Int32 = dt.Rows.Count
						' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
						' and IsMaxRows is set.
						If rowCount > item.MaxRows Then
							item.IsMaxRows = True
							dt = If(item.MaxRows > 0, dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable, dt.Clone())
						End If

						' set the master table of the item
						item.MasterData = dt

						' add result item to our collection
						CacheItemList.Add(item)

						item.Finalise(webUserName, startTicks)
					Catch sqlEx As SqlException
						item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
					Catch ex As Exception
						item.Finalise(webUserName, startTicks, Nothing, ex)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' A failed load returns its error at once, with no max-rows handling.
					If Not item.Success Then
						Return item
					End If
				End If

				' moved post property as it's generic now.. only handle multiple rows here.
				If item.IsMaxRows Then
					'# if true display little window that says data retrieved is the MaxRows - and allow them update it or increase it etc.
					RENNONOR.HandleDALIsMaxRows?.Invoke(item)
					Return item
				End If

				Return item
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
			' --- Start of user code

			' --- End of user code

		End Function
	End Class
End Namespace
