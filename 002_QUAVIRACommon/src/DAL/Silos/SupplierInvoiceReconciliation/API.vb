' Reads supplier invoice reconciliation rows through a per-instance cache, and runs the matching
' save and delete stored procedures. Get first drops expired items from CacheItemList. It then
' looks for a cached item whose filters cover the request, and only on a miss does it query the
' database, cut the table to the configured row limit and add the new item to the list. A cache
' hit and a fresh fetch both go through CacheItem.ApplyLinq, so callers get a filtered copy and
' the cached table stays whole. Save and Delete each open their own connection and, in their
' Finally blocks, clear this cache and related caches through CacheExpiry, whether or not the
' procedure succeeded. Each public call stamps LastActivityDateTime and hides the hourglass in an
' outer Finally on every exit.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports System.Data.SqlClient

Namespace DAL.Silos.SupplierInvoiceReconciliation

	Public Class API

		''' <summary>
		''' Credentials for the connection that each Get miss, Save and Delete opens afresh; no
		''' connection is kept between calls.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Get prunes this list and appends fetched items to it; cached items keep the whole table
		''' as fetched, before any ApplyLinq filtering.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem) = New BlockingCollection(Of QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem)
		Friend Property CacheName As String = "SupplierInvoiceReconciliation"

		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return Me.CacheItemList.Where(Function([item]) [item].CacheItemID = id).Any()
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Returns either a new filtered item from ApplyLinq or, after a failed fetch, the
		''' request's own item unfiltered.
		''' </summary>
		Public Function [Get](Optional ByVal DateFrom As Nullable(Of Date) = Nothing, Optional ByVal DateTo As Nullable(Of Date) = Nothing, Optional ByVal PurchaseOrderID As Nullable(Of Integer) = Nothing, Optional ByVal SupplierID As Nullable(Of Integer) = Nothing) As QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem

			' Starts as the request's own item; a cache hit replaces it below, and it has no
			' MasterData until a fetch fills it.
			Dim ci As QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem = New QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem(DateFrom:=DateFrom, DateTo:=DateTo, PurchaseOrderID:=PurchaseOrderID, SupplierID:=SupplierID)
			ci.ProcName = "usp_GetSupplierInvoiceReconciliation"
			ci.RootName = "SupplierInvoiceReconciliation"
			ci.RootDisplayName = "SupplierInvoiceReconciliation"
			Dim webUserName As String = Nothing

			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				' The loop bound is read once, and BlockingCollection's default queue order puts
				' each re-added item at the back, so each item present at the start is taken once
				' and only unexpired ones go back. For example, with 3 items and one expired there
				' are 3 takes and 2 adds.
				For i As Integer = 1 To Me.CacheItemList.Count
					Dim taken As QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
				Next

				' Items with the latest ExpiryDateTime are tried first, and the first match found
				' wins.
				For Each existingCacheItem In Me.CacheItemList.OrderByDescending(Function([item]) [item].ExpiryDateTime)
					' A truncated table may lack rows for other filter values, so it is reused
					' only when all four filters match exactly.
					If existingCacheItem.IsMaxRows = True Then
						If existingCacheItem.DateFrom.ExactMatch(DateFrom) AndAlso existingCacheItem.DateTo.ExactMatch(DateTo) AndAlso existingCacheItem.PurchaseOrderID.ExactMatch(PurchaseOrderID) AndAlso existingCacheItem.SupplierID.ExactMatch(SupplierID) Then
							ci = existingCacheItem
							Exit For
						End If
					Else
						' A complete table can serve a narrower request: the dates must match, and
						' a PurchaseOrderID or SupplierID is checked only when the cached item was
						' fetched with one. For example, an item fetched with SupplierID Nothing
						' serves a request for SupplierID 5, and ApplyLinq then keeps only
						' supplier 5's rows.
						If existingCacheItem.DateFrom.ExactMatch(DateFrom) Then
							If existingCacheItem.DateTo.ExactMatch(DateTo) Then
								If existingCacheItem.PurchaseOrderID.HasValue AndAlso Not existingCacheItem.PurchaseOrderID.ExactMatch(PurchaseOrderID) Then
									Continue For
								End If
								If existingCacheItem.SupplierID.HasValue AndAlso Not existingCacheItem.SupplierID.ExactMatch(SupplierID) Then
									Continue For
								End If
								ci = existingCacheItem
								Exit For
							End If
						End If
					End If
				Next

				' Nothing only on a miss: items enter the list on the line after MasterData is
				' set, so a cache hit always has data.
				If ci.MasterData Is Nothing Then

					' Ticks of the current time serve as the ID that CacheExists looks up.
					ci.CacheItemID = Date.Now.Ticks
					ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierInvoiceReconciliation)
					ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierInvoiceReconciliation)
					ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierInvoiceReconciliation)
					Dim conn = New Connection()
					Dim cmd As SqlCommand
					Dim adapter As SqlDataAdapter = New SqlDataAdapter
					Dim dt As DataTable = New DataTable
					Dim startTicks = Date.Now.Ticks
					' SQLParameters builds new SqlParameter objects on every read, so the list
					' stored here and the one added to the command are separate sets.
					ci.Parameters = ci.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						' A failed open becomes an exception, so the general Catch below records
						' it on the item.
						If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
						cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
						adapter.SelectCommand = cmd
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()
						Dim rowCount As Integer = dt.Rows.Count
						' For example, MaxRows 1000 with 1500 rows returned keeps the first 1000
						' and sets IsMaxRows. With MaxRows 0 and any rows returned, an empty table
						' with the same columns is kept.
						If rowCount > ci.MaxRows Then
							ci.IsMaxRows = True
							dt = If(ci.MaxRows > 0, dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable, dt.Clone()) 'Truncate the data table based on MaxRows
						End If
						ci.MasterData = dt
						' Added only after MasterData is set; an exception before this line leaves
						' the list unchanged.
						Me.CacheItemList.Add(ci)
						ci.Finalise(webUserName, startTicks)
					Catch ex As SqlException
						ci.Finalise(webUserName, startTicks, sqlException:=ex)
					Catch ex As Exception
						ci.Finalise(webUserName, startTicks, exception:=ex)
					Finally
						If Not conn Is Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' A failed fetch returns the item as it stands, skipping the max-rows handler
					' and ApplyLinq, which reads MasterData.
					If Not ci.Success Then
						Return ci
					End If

				End If

				' Runs for cache hits as well as fresh fetches, and receives the cached,
				' unfiltered item.
				If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

				Return ci.ApplyLinq(PurchaseOrderID, SupplierID)

			Finally

				' Runs on every exit, including the early return and exceptions, even when a cache
				' hit meant no hourglass was shown.
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' PurchaseOrderID is sent in and read back from the procedure; a missing returned value
		''' becomes a failure recorded on the result rather than an exception for the caller.
		''' </summary>
		Public Function Save(InvoiceID As Nullable(Of Integer), PurchaseOrderID As Nullable(Of Integer)) As QUAVIRA.Common.DAL.Framework.ProcResult

			Dim parameters As List(Of System.Data.SqlClient.SqlParameter) = New List(Of System.Data.SqlClient.SqlParameter)
			Dim webUserName As String = Nothing

			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("InvoiceID", System.Data.SqlDbType.Int, ParameterDirection.Input, InvoiceID))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", System.Data.SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))

				Dim result As New QUAVIRA.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveSupplierInvoiceReconciliation", .RootName = "SupplierInvoiceReconciliation", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE}

				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn = New Connection()
				Dim cmd As SqlCommand
				Dim startTicks = Date.Now.Ticks

				Try

					If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierInvoiceReconciliation), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()
					' DBNull cannot convert to Integer?, so an empty return is treated as a failed
					' save; the throw is caught below and recorded in the result.
					If cmd.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PurchaseOrderID")
					result.ReturnValue = CType(cmd.Parameters("@PurchaseOrderID").Value, Integer?)
					result.Finalise(webUserName, startTicks)

				Catch ex As SqlException
					result.Finalise(webUserName, startTicks, , sqlException:=ex)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, exception:=ex)
				Finally
					' Placed in Finally, so related caches are cleared after failures too, before
					' the connection is closed.
					CacheExpiry.ExpireSaveRelatedCache()
					If Not conn Is Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return result

			Finally

				QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' Works like Save, but both parameters are input only and no ReturnValue is set; related
		''' caches are cleared in Finally whatever the outcome.
		''' </summary>
		Public Function Delete(InvoiceID As Nullable(Of Integer), PurchaseOrderID As Nullable(Of Integer)) As QUAVIRA.Common.DAL.Framework.ProcResult

			Dim parameters As List(Of System.Data.SqlClient.SqlParameter) = New List(Of System.Data.SqlClient.SqlParameter)
			Dim webUserName As String = Nothing

			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try

				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("InvoiceID", System.Data.SqlDbType.Int, ParameterDirection.Input, InvoiceID))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", System.Data.SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

				Dim result As New QUAVIRA.Common.DAL.Framework.ProcResult With {.ProcName = "usp_DeleteSupplierInvoiceReconciliation", .RootName = "SupplierInvoiceReconciliation", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.DELETE}

				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn = New Connection()
				Dim cmd As SqlCommand
				Dim startTicks = Date.Now.Ticks

				Try

					If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierInvoiceReconciliation), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()
					result.Finalise(webUserName, startTicks)

				Catch ex As SqlException
					result.Finalise(webUserName, startTicks, , , sqlException:=ex)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, , exception:=ex)
				Finally
					CacheExpiry.ExpireDeleteRelatedCache()
					If Not conn Is Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return result

			Finally

				QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

End Namespace
