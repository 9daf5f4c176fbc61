' Serves the StocktakeType list through an in-memory cache kept in a BlockingCollection for each
' API instance. Get first drops expired entries and then returns the entry with the latest expiry.
' Only when none is left does it run usp_GetStocktakeType with the stored credentials, trim the
' rows to MaxRows, cache the result and finalise it. LastActivityDateTime is stamped on each call,
' and the hourglass hide callback runs on every path.
Namespace DAL.Silos.StocktakeType
Public Class API

#Region "properties"

	Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

	Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return (From item In Me.CacheItemList Where (item.CacheItemID = id)).Any()
		End Get
	End Property

#End Region

#Region "constructors"

	Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
		MyBase.New()
		Me.CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Me.CacheName = "StocktakeType"
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "methods"

	Public Function [Get]() As CacheItem
		' Placeholder with no MasterData: a cached entry replaces it, otherwise it is filled from
		' the database.
		Dim result As New CacheItem
		result.ProcName = "usp_GetStocktakeType"
		result.RootName = "StocktakeType"
		result.RootDisplayName = "StocktakeType"
		' Stays Nothing and is passed to each Finalise call.
		Dim webUserName As String = Nothing

		QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
		Try
			' The count is read once before the loop, so each entry present at the start is taken
			' once; unexpired ones are re-added and expired ones dropped. Example: three entries
			' with one expired leave two.
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
			Next
			' Picks the entry expiring last; an empty collection leaves the placeholder in place.
			For Each cachedItem In (From item In Me.CacheItemList Order By item.ExpiryDateTime Descending)
				result = cachedItem
				Exit For
			Next
			If result.MasterData Is Nothing Then
				' The current time in ticks becomes the ID that CacheExists looks up.
				result.CacheItemID = Date.Now.Ticks
				result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeType)
				result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeType)
				result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeType)

				Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
				Dim cmd As System.Data.SqlClient.SqlCommand
				Dim adapter As New System.Data.SqlClient.SqlDataAdapter
				Dim queryTable As New Data.DataTable
				Dim startTicks As Long = Date.Now.Ticks
				result.Parameters = result.SQLParameters
				Try
					QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New System.Exception(conn.ConnectionError)
					End If

					cmd = New System.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
					' This is an empty array, since StocktakeType.CacheItem defines no parameters.
					cmd.Parameters.AddRange(result.SQLParameters.ToArray)

					adapter.SelectCommand = cmd
					queryTable.BeginLoadData()
					adapter.Fill(queryTable)
					queryTable.EndLoadData()

					Dim rowsCount As Integer = queryTable.Rows.Count
					' If MaxRows is Nothing the comparison yields Nothing, which If treats as
					' False, so nothing is trimmed. Example: 500 rows with MaxRows 200 keep the
					' first 200 and set IsMaxRows.
					If rowsCount > result.MaxRows Then
						result.IsMaxRows = True
						queryTable = (From row In queryTable Take result.MaxRows.Value).CopyToDataTable
					End If

					result.MasterData = queryTable
					' Reached only when the fill succeeds; on an exception control jumps to a
					' Catch first, so a failed query is never cached.
					Me.CacheItemList.Add(result)

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As Data.SqlClient.SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As System.Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					adapter.Dispose()
				End Try

				' A failed query returns at once and skips the max-rows callback, while the outer
				' Finally still hides the hourglass.
				If Not result.Success Then Return (result)
			End If

			' A cached entry that was trimmed when first loaded also reaches this, so the callback
			' fires again on every cache hit.
			If result.IsMaxRows Then
				QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
			End If
		Finally
			QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

		Return (result)
	End Function

#End Region

End Class
End Namespace
