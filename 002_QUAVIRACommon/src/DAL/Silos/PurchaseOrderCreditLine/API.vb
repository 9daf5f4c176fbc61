' Reads, saves and deletes purchase order credit lines through stored procedures, and keeps read
' results in an in-memory cache with expiry. Get first drops expired entries and then looks for a
' cached item that covers the requested filters. It queries the database only on a miss, caches
' the table (cut down if it is too large), and then narrows it with ApplyLinq. Save and Delete run
' their procedures directly and then call CacheExpiry, which also clears this class's own list, so
' later Get calls reload. Each method stamps LastActivityDateTime, and an outer Finally hides the
' hourglass even when the work fails.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.PurchaseOrderCreditLine

Public Class API

	''' <summary>
	''' Cache shared between Get, which purges, searches and adds to it, and CacheExpiry, which
	''' clears it. BlockingCollection allows concurrent Add and TryTake without extra locking here.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "PurchaseOrderCreditLine"

	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList
					Where item.CacheItemID = id).Any()
		End Get
	End Property

	Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


	''' <summary>
	''' Both filters are optional, and a Nothing filter means no restriction. The method returns a
	''' cached or freshly loaded item narrowed by ApplyLinq, or the unloaded item with Success false
	''' when loading fails.
	''' </summary>
	Public Function [Get](Optional PurchaseOrderCreditLineID As Integer? = Nothing,
						  Optional PurchaseOrderID As Integer? = Nothing) As CacheItem
		' The blank request item, kept when no cached entry matches; its two IDs drive the
		' parameters and the later filtering.
		Dim ci As New CacheItem(PurchaseOrderCreditLineID, PurchaseOrderID)
		ci.ProcName = "usp_GetPurchaseOrderCreditLine"
		ci.RootName = "PurchaseOrderCreditLine"
		ci.RootDisplayName = "PurchaseOrderCreditLine"
		Dim webUserName As String = Nothing
		LastActivityDateTime = Now
		Try

			' Removes each entry once and re-adds only the unexpired ones; for example, 5 entries
			' with 2 expired leave 3. The loop is bounded by the starting Count because re-added
			' entries go back into the collection, so a loop that ran until the collection was
			' empty would never end.
			For n As Integer = CacheItemList.Count To 1 Step -1
				Dim takenItem As CacheItem = Nothing
				If Not CacheItemList.TryTake(takenItem) Then Exit For
				If takenItem.ExpiryDateTime > Now Then CacheItemList.Add(takenItem)
			Next

			For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) AndAlso
					   GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then

						ci = item
						Exit For
					End If
				Else
					If item.PurchaseOrderCreditLineID.HasValue AndAlso
					   Not GeneralHelpers.ExactMatch(item.PurchaseOrderCreditLineID, PurchaseOrderCreditLineID) Then Continue For
					If item.PurchaseOrderID.HasValue AndAlso
					   Not GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then Continue For

					ci = item
					Exit For
				End If
			Next

			' No cached data, so load from the database; the Ticks value gives the new entry the
			' ID that CacheExists looks up.
			If ci.MasterData Is Nothing Then
				ci.CacheItemID = Now.Ticks
				ci.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)
				ci.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)
				ci.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderCreditLine)
				Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
				Dim cmd As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Long = Now.Ticks
				' Records the parameters on the item before the call, so Finalise has them whether
				' the call succeeds or fails.
				ci.Parameters = ci.SQLParameters
				Try
					ShowDALHourGlass?.Invoke

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand() With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = ci.QueryTimeout,
						.CommandText = ci.ProcName
					}
					cmd.Parameters.AddRange(ci.SQLParameters.ToArray())
					adapter.SelectCommand = cmd
					dt.BeginLoadData()
					adapter.Fill(dt)
					dt.EndLoadData()

					Dim dtRowCount As Integer = dt.Rows.Count

					' With MaxRows = 100 and 250 rows returned, the first 100 rows are kept and
					' IsMaxRows is set. With MaxRows = 0, only the empty schema is kept. If
					' MaxRows is Nothing, the nullable comparison yields Nothing, which If treats
					' as False, so no truncation happens.
					If dtRowCount > ci.MaxRows Then
						ci.IsMaxRows = True
						dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable(), dt.Clone())
					End If

					ci.MasterData = dt

					' The entry is cached only after a successful fill, so a failed load leaves
					' the cache unchanged and the next call retries the database.
					CacheItemList.Add(ci)
					ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					' SQL errors and other errors go to different Finalise arguments, so callers
					' can tell database failures from connection or code failures.
					ci.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs on success and failure alike, releasing the connection and adapter
					' created for this load.
					conn?.CloseConn()
					conn.Dispose()
					adapter.Dispose()

				End Try

				' Failed loads return before ApplyLinq and before the max-rows callback.
				If Not ci.Success Then Return ci

			End If

			' Runs for both fresh and cached truncated entries, so the caller is told every time
			' partial data is served.
			If ci.IsMaxRows Then HandleDALIsMaxRows?.Invoke(ci)
			Return ci.ApplyLinq(PurchaseOrderCreditLineID, PurchaseOrderID)

		Finally
			HideDALHourGlass?.Invoke
		End Try
	End Function

	''' <summary>
	''' PurchaseOrderCreditLineID is passed InputOutput. The procedure writes back the saved line's
	''' ID, and that ID becomes ReturnValue.
	''' </summary>
	Public Function Save(
		CreditItemPrice As Decimal?,
		CreditItemQty As Decimal?,
		CreditLinePrice As Decimal?,
		CreditTypeID As Integer?,
		Notes As String,
		ProductID As Integer?,
		PurchaseOrderCreditLineID As Integer?,
		PurchaseOrderID As Integer?,
		PurchaseOrderLineID As Integer?,
		StockTypeID As Integer?
		) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim webUserName As String = Nothing
		LastActivityDateTime = Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("CreditItemPrice", SqlDbType.Money, ParameterDirection.Input, CreditItemPrice))
			parameters.Add(ParameterHelper.CreateParameter("CreditItemQty", SqlDbType.Decimal, ParameterDirection.Input, CreditItemQty))
			parameters.Add(ParameterHelper.CreateParameter("CreditLinePrice", SqlDbType.Money, ParameterDirection.Input, CreditLinePrice))
			parameters.Add(ParameterHelper.CreateParameter("CreditTypeID", SqlDbType.Int, ParameterDirection.Input, CreditTypeID))
			parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderCreditLineID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
			parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))

			Dim result As New ProcResult With {
				.ProcName = "usp_SavePurchaseOrderCreditLine",
				.RootName = "PurchaseOrderCreditLine",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.SAVE
			}

			ShowDALHourGlass?.Invoke
			Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
			Dim startTicks As Long = Now.Ticks
			Dim cmd As SqlCommand
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd = New SqlCommand() With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePurchaseOrderCreditLine),
					.CommandText = result.ProcName
				}
				cmd.Parameters.AddRange(parameters.ToArray())
				cmd.ExecuteNonQuery()

				' A missing output ID is treated as a failed save, so Finalise receives an
				' exception instead of a null ReturnValue.
				If cmd.Parameters("@PurchaseOrderCreditLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PurchaseOrderCreditLineID")
				result.ReturnValue = CType(cmd.Parameters("@PurchaseOrderCreditLineID").Value, Integer?)

				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlException
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Runs in Finally, so related caches are cleared even when the save failed or only
				' partly ran.
				CacheExpiry.ExpireSaveRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return result
		Finally
			HideDALHourGlass?.Invoke
		End Try
	End Function


	''' <summary>
	''' Same flow as Save without an output value; success depends only on ExecuteNonQuery not
	''' throwing.
	''' </summary>
	Public Function Delete(
			PurchaseOrderCreditLineID As Integer?
		) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim webUserName As String = Nothing
		LastActivityDateTime = Now
		Try

			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderCreditLineID))

			Dim result As New ProcResult With {
				.ProcName = "usp_DeletePurchaseOrderCreditLine",
				.RootName = "PurchaseOrderCreditLine",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.DELETE
			}

			ShowDALHourGlass?.Invoke
			Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
			Dim startTicks As Long = Now.Ticks
			Dim cmd As SqlCommand
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd = New SqlCommand() With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeletePurchaseOrderCreditLine),
					.CommandText = result.ProcName
				}
				cmd.Parameters.AddRange(parameters.ToArray())
				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlException
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Runs in Finally, so related caches are cleared whether or not the delete
				' succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return result
		Finally
			HideDALHourGlass?.Invoke
		End Try
	End Function
End Class

End Namespace
