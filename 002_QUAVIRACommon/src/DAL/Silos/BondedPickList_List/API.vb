' Returns bonded pick list rows for a set of optional filters and keeps recent results in an
' in-memory list of CacheItem objects, so repeated requests on the same API instance can be
' answered without a database call. Get first drops expired items, then searches the rest, latest
' expiry first, for an item whose stored filters cover the request. If none matches, it runs
' usp_GetBondedPickList_List, cuts the rows to the configured maximum and adds the new item to the
' cache. Every successful result is then narrowed to the caller's filters through ApplyLinq.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_List

	Public Class API


#Region "API Specific Properties & Methods"

		''' <summary>
		''' Supplies server, database, user name and password each time Get has to open a connection
		''' for a fetch.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Get removes expired items from this list and appends each successful fresh fetch to it.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem)

		Friend Property CacheName As String

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Any()
			End Get
		End Property

#End Region


#Region "Constructor"

		Public Sub New(appDbCredentials As AppDBCredentials)
			CacheItemList = New BlockingCollection(Of CacheItem)()
			CacheName = "BondedPickList_List"
			_appDbCredentials = appDbCredentials
		End Sub

#End Region


#Region "Methods to Real Data"

		Public Function [Get](Optional ByVal DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional BondedPickListTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional FromLocationID As Integer? = Nothing, Optional ByVal IsUnconfirmed As Boolean = False, Optional ByVal ToLocationID As Integer? = Nothing, Optional BondedPickListRef As String = Nothing) As CacheItem

			' Starts as the request's own filters; it is swapped for a matching cached item, or
			' else becomes the new cache entry filled by the database fetch.
			Dim oWhere As CacheItem = New CacheItem(DateFrom, DateTo, BondedPickListTypeID, ClientID, FromLocationID, IsUnconfirmed, ToLocationID, BondedPickListRef)
			oWhere.ProcName = "usp_GetBondedPickList_List"

			'XML Object Template Information
			oWhere.RootName = "BondedPickList_List"
			oWhere.RootDisplayName = "BondedPickList_List"

			Dim webUserName As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now
			Try

				'1. Expire out of data date cached items
				Dim CheckTime As Date = Date.Now
				' TryTake drains the whole collection, and only items expiring after CheckTime are
				' put back, so an item expiring at 10:05 survives a check at 10:00 but not one at
				' 10:06.
				Dim Kept As New List(Of CacheItem)
				Dim Taken As CacheItem = Nothing
				While CacheItemList.TryTake(Taken)
					If Taken.ExpiryDateTime > CheckTime Then Kept.Add(Taken)
				End While
				For Each Fresh In Kept
					CacheItemList.Add(Fresh)
				Next

				'2. Send existing cached data in reverse order (latest first)
				For Each Existing In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
					' A MaxRows item holds a cut-down row set, so filtering it further could miss
					' rows that were dropped, which is why it needs every parameter to match.
					If Existing.IsMaxRows Then
						'Only serve MaxRows results when ALL parameters match
						If ExactMatch(Existing.DateFrom, DateFrom) AndAlso ExactMatch(Existing.DateTo, DateTo) AndAlso ExactMatch(Existing.BondedPickListTypeID, BondedPickListTypeID) AndAlso ExactMatch(Existing.ClientID, ClientID) AndAlso ExactMatch(Existing.FromLocationID, FromLocationID) AndAlso ExactMatch(Existing.IsUnconfirmed, IsUnconfirmed) AndAlso ExactMatch(Existing.ToLocationID, ToLocationID) AndAlso ExactMatch(Existing.BondedPickListRef, BondedPickListRef) Then
							oWhere = Existing
							Exit For
						End If
					Else
						'Without reaching MaxRows so can serve Result Data from this set when required parameters match
						If Not ExactMatch(Existing.DateFrom, DateFrom) Then
							Continue For
						End If
						If Not ExactMatch(Existing.DateTo, DateTo) Then
							Continue For
						End If
						' A cached set fetched without this filter is accepted for any requested
						' value and ApplyLinq narrows it later, so cached ClientID Nothing serves
						' a request for ClientID 5, but cached ClientID 5 does not serve a request
						' for Nothing.
						If Existing.BondedPickListTypeID.HasValue = True Then
							If Not ExactMatch(Existing.BondedPickListTypeID, BondedPickListTypeID) Then
								Continue For
							End If
						End If
						If Existing.ClientID.HasValue = True Then
							If Not ExactMatch(Existing.ClientID, ClientID) Then
								Continue For
							End If
						End If
						If Existing.FromLocationID.HasValue = True Then
							If Not ExactMatch(Existing.FromLocationID, FromLocationID) Then
								Continue For
							End If
						End If
						' A cached set fetched with IsUnconfirmed False serves either request
						' value, while one fetched with True serves only True.
						If Existing.IsUnconfirmed = True AndAlso Existing.IsUnconfirmed <> IsUnconfirmed Then
							Continue For
						End If
						If Existing.ToLocationID.HasValue = True Then
							If Not ExactMatch(Existing.ToLocationID, ToLocationID) Then
								Continue For
							End If
						End If
						If Existing.BondedPickListRef IsNot Nothing Then
							If Not ExactMatch(Existing.BondedPickListRef, BondedPickListRef) Then
								Continue For
							End If
						End If

						'Found A Match!
						oWhere = Existing
						Exit For
					End If
				Next

				'3. If no cached result was found, get from SQL Server, add to cache and return - else return cached result.
				If oWhere.MasterData Is Nothing Then

					' The current tick count becomes the item's ID, which is what CacheExists
					' looks up.
					oWhere.CacheItemID = Date.Now.Ticks
					' Timeout, expiry minutes and row limit are all read from per-procedure
					' settings for this stored procedure.
					oWhere.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedPickList_List)
					oWhere.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedPickList_List)
					oWhere.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedPickList_List)

					Dim conn As New Connection
					Dim cmd As SqlClient.SqlCommand

					'Create new data adapter to connect to the stored procedure.
					Dim adapter As New SqlClient.SqlDataAdapter
					Dim dtData As New DataTable

					Dim startTicks As Long = DateTime.Now.Ticks

					oWhere.Parameters = oWhere.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.[Database], _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(conn.ConnectionError)
						Else
							cmd = New SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = oWhere.QueryTimeout,
							.CommandText = oWhere.ProcName
					}

							'Add parameters to the stored procedure call.
							cmd.Parameters.AddRange(oWhere.SQLParameters.ToArray())

							'Query the database.
							adapter.SelectCommand = cmd

							dtData.BeginLoadData()
							adapter.Fill(dtData)
							dtData.EndLoadData()

							'Take only up to the max rows from the results
							Dim RowCount As Integer = dtData.Rows.Count
							' With MaxRows 500 and 620 rows returned, the first 500 are kept and
							' IsMaxRows is set. A limit of zero or less yields an empty clone with
							' the same columns, because CopyToDataTable throws on a sequence with
							' no rows.
							If RowCount > oWhere.MaxRows Then
								oWhere.IsMaxRows = True
								dtData = If(oWhere.MaxRows > 0, dtData.AsEnumerable().Take(oWhere.MaxRows).CopyToDataTable(), dtData.Clone())
							End If

							oWhere.MasterData = dtData
							' Only a fill that completes reaches this line, so a failed fetch is
							' never cached.
							CacheItemList.Add(oWhere)

						End If

						' Finalise receives the start ticks on every path, and the caught
						' exception when there is one.
						oWhere.Finalise(webUserName, startTicks)

					Catch sqlEx As SqlClient.SqlException
						oWhere.Finalise(webUserName, startTicks, SQLException:=sqlEx)
					Catch ex As Exception
						oWhere.Finalise(webUserName, startTicks, Exception:=ex)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()

						'ADO.Net cleanup
						adapter.Dispose()
					End Try

					' A failed fetch is returned as it is, without the max-rows handler or
					' ApplyLinq.
					If Not oWhere.Success Then
						Return oWhere
					End If

				End If

				' The handler runs for cut-down results whether they came from the cache or from a
				' fresh fetch.
				If oWhere.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(oWhere)
				End If

				' The dates are not passed here because cache matching has already required them
				' to match exactly.
				Return oWhere.ApplyLinq(BondedPickListTypeID:=BondedPickListTypeID, ClientID:=ClientID, FromLocationID:=FromLocationID, IsUnconfirmed:=IsUnconfirmed, ToLocationID:=ToLocationID, BondedPickListRef:=BondedPickListRef)

			Finally
				' This outer Finally hides the hourglass on every exit, including cache hits where
				' it was never shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

	End Class

	Public Class CacheExpiry
	End Class


End Namespace
