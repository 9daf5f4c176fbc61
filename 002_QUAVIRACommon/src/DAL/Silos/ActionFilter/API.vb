' Serves the ActionFilter list from an in-memory cache, running usp_GetActionFilter only when no
' unexpired entry is held. Get first drops expired items, then returns the cached entry with the
' latest ExpiryDateTime. On a miss it reads the timeout, expiry and row limit for that procedure
' from RENNONOR.DataLayer, fills a DataTable, caches the result and calls Finalise to record
' timing and errors. The outer Finally hides the hourglass on every return path, whether or not
' the query ran.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Threading
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ActionFilter
	Public Class API

#Region " Variables "
		Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Properties "
		''' <summary>
		''' Shared by all Get calls on this instance; BlockingCollection allows TryTake and Add to
		''' run from several threads at once.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ActionFilter"
#End Region

#Region " Constructor "
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

#Region " Public Methods "
		Public Function [Get]() As CacheItem
			Dim result = New CacheItem With {
				.ProcName = "usp_GetActionFilter",
				.RootName = "ActionFilter",
				.RootDisplayName = "ActionFilter"
			}
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Remove expired items
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Get current data in descending order by ExpiryDateTime
				For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
					result = item
					Exit For
				Next

				' If the DAL hasn't got any items currently cached.
				If result.MasterData Is Nothing Then
					' The creation ticks serve as the ID that CacheExists looks up.
					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetActionFilter)
					result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetActionFilter)
					result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetActionFilter)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dt As New DataTable
					Dim startTicks As Long = DateTime.Now.Ticks
					result.Parameters = result.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
						cmd.Parameters.AddRange(result.SQLParameters.ToArray)
						adapter.SelectCommand = cmd
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()
						' E.g. MaxRows 100 with 150 rows keeps the first 100 and sets IsMaxRows.
						' MaxRows 0 keeps only the columns through Clone, since CopyToDataTable
						' throws on an empty sequence.
						If dt.Rows.Count > result.MaxRows Then
							result.IsMaxRows = True
							dt = If(result.MaxRows > 0, dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable, dt.Clone())
						End If
						' Only a completed fill reaches the cache, so a failed query leaves it
						' empty and the next Get queries again.
						result.MasterData = dt

						' Add the result to the cache.
						CacheItemList.Add(result)

						' Finalise
						result.Finalise(webUserName, startTicks)
					Catch ex As SqlException
						result.Finalise(webUserName, startTicks, sqlException:=ex)
					Catch ex As Exception
						result.Finalise(webUserName, startTicks, exception:=ex)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' Failures return here and skip the max-rows handler; the outer Finally still
					' hides the hourglass.
					If Not result.Success Then
						Return result
					End If

				End If

				' Also runs on cache hits, so a truncated cached result raises the handler on each
				' Get.
				If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
				Return result
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region

#Region " Derived Properties "
		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
			End Get
		End Property
#End Region

	End Class
End Namespace
