' Holds one cached result of usp_GetSupplierInvoiceReconciliation together with the four filters
' it was fetched with. API.Get builds one per request, sends SQLParameters to the procedure and
' compares the filter properties against later requests. ApplyLinq then produces a separate item
' whose table keeps only the rows for the requested purchase order and supplier.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace DAL.Silos.SupplierInvoiceReconciliation

	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem

		#Region "Overrides"

		''' <summary>
		''' Filters the data was fetched with; API.Get matches requests on them, and ApplyLinq
		''' overwrites the purchase order and supplier on its copy with the requested values.
		''' </summary>
		Public Property DateFrom As Nullable(Of Date)
		Public Property DateTo As Nullable(Of Date)
		Public Property PurchaseOrderID As Nullable(Of Integer)
		Public Property SupplierID As Nullable(Of Integer)

		''' <summary>
		''' Builds a new list of new parameters on every read, so each SqlCommand gets its own
		''' objects; a null filter is passed to CreateParameter as is.
		''' </summary>
		Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of SqlClient.SqlParameter)
			Get
				Dim parameters = New System.Collections.Generic.List(Of SqlClient.SqlParameter)
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", System.Data.SqlDbType.Date, System.Data.ParameterDirection.Input, Me.DateFrom))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DateTo", System.Data.SqlDbType.Date, System.Data.ParameterDirection.Input, Me.DateTo))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.PurchaseOrderID))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.SupplierID))

				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of SqlClient.SqlParameter)
			Get
				Dim parameters = New System.Collections.Generic.List(Of SqlClient.SqlParameter)
				parameters.AddRange(Me.SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(DateFrom As Nullable(Of Date), DateTo As Nullable(Of Date), PurchaseOrderID As Nullable(Of Integer), SupplierID As Nullable(Of Integer))
			Me.DateFrom = DateFrom
			Me.DateTo = DateTo
			Me.PurchaseOrderID = PurchaseOrderID
			Me.SupplierID = SupplierID
		End Sub

		''' <summary>
		''' Copies the cache metadata, sets the requested filters and selects the matching rows. For
		''' example, with 10 cached rows and 3 of them with SUPPLIERID 5, SupplierID 5 and
		''' PurchaseOrderID Nothing give a 3-row table, while SupplierID 7 with no matching rows
		''' gives an empty table.
		''' </summary>
		Public Function ApplyLinq(PurchaseOrderID As Nullable(Of Integer), SupplierID As Nullable(Of Integer)) As QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem

			Dim filteredci As QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem = New QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.CacheItem(Me.DateFrom, Me.DateTo, Me.PurchaseOrderID, Me.SupplierID)

			filteredci.PurchaseOrderID = PurchaseOrderID
			filteredci.SupplierID = SupplierID

			' Keeps the cached ID and expiry, so a caller can pass the ID to API.CacheExists.
			filteredci.CacheItemID = Me.CacheItemID
			filteredci.CacheExpiryMins = Me.CacheExpiryMins
			filteredci.ExpiryDateTime = Me.ExpiryDateTime
			filteredci.ProcName = Me.ProcName
			filteredci.RootName = Me.RootName
			filteredci.RootDisplayName = Me.RootDisplayName
			filteredci.IsMaxRows = Me.IsMaxRows

			If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim rows As IEnumerable(Of System.Data.DataRow)
				Try
					' Field(Of Integer?) reads DBNull as Nothing, so a row with a null column
					' never matches a filter that has a value. ToList runs the query inside this
					' Try.
					rows = From row In Me.MasterData Where If(filteredci.PurchaseOrderID.HasValue, filteredci.PurchaseOrderID.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERID) = filteredci.PurchaseOrderID, True) AndAlso If(filteredci.SupplierID.HasValue, filteredci.SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = filteredci.SupplierID, True) Select row
					rows = rows.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for SupplierInvoiceReconciliation", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so no match yields an empty clone
				' with the same columns.
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					filteredci.MasterData = rows.CopyToDataTable
				Else
					filteredci.MasterData = Me.MasterData.Clone
				End If
			Else
				' Copy duplicates rows as well as columns, so changes to the returned table do not
				' reach the cached one.
				filteredci.MasterData = Me.MasterData.Copy
			End If

			Return filteredci

		End Function

		#End Region

	End Class

End Namespace
