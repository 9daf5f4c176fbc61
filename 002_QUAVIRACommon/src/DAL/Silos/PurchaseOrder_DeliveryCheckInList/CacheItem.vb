' Holds one cached result set of the delivery check-in list, together with the five filter values
' that produced it, and turns those values into stored-procedure parameters. ApplyLinq derives a
' new item from an already loaded one by filtering its MasterData rows in memory on location,
' purchase order number and supplier. It also copies the cache bookkeeping fields across, so the
' derived item keeps the same identity and expiry as its source.
Imports System.Linq
Imports System.Data
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Namespace DAL.Silos.PurchaseOrder_DeliveryCheckInList
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

	Property DeliveryFromDate As Date?
	Property DeliveryToDate As Date?
	Property DeliveryLocationID As Integer?
	Property PurchaseOrderNo As Integer?
	Property SupplierID As Integer?

	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Each argument may be Nothing. A Nothing value is handed to CreateParameter as it is, and in
	''' ApplyLinq it means that column is not filtered.
	''' </summary>
	Public Sub New(ByVal DeliveryFromDate As Date?, ByVal DeliveryToDate As Date?, ByVal DeliveryLocationID As Integer?, ByVal PurchaseOrderNo As Integer?, ByVal SupplierID As Integer?)
		MyBase.New
		Me.DeliveryFromDate = DeliveryFromDate
		Me.DeliveryToDate = DeliveryToDate
		Me.DeliveryLocationID = DeliveryLocationID
		Me.PurchaseOrderNo = PurchaseOrderNo
		Me.SupplierID = SupplierID
	End Sub

	''' <summary>
	''' Builds a new list on every read, with one Input parameter per filter property in a fixed
	''' order, so changing a property later does not alter a list already returned.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters = New List(Of SqlClient.SqlParameter)
			parameters.Add(ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
			parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
			Return parameters
		End Get
	End Property

	''' <summary>
	''' Returns a separate list holding the same parameter objects as SQLParameters; ApplyLinq only
	''' checks it for being present and non-empty.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters = New List(Of SqlClient.SqlParameter)
			parameters.AddRange(Me.SQLParameters)
			Return parameters
		End Get
	End Property

	''' <summary>
	''' The dates are taken from Me and never compared against rows; only the three arguments
	''' replace the source's values and drive the filter. Example: with arguments 3, Nothing,
	''' Nothing, the result keeps only rows whose DELIVERYLOCATIONID is 3, whatever their order
	''' number or supplier.
	''' </summary>
	Public Overloads Function ApplyLinq(ByVal DeliveryLocationID As Integer?, ByVal PurchaseOrderNo As Integer?, ByVal SupplierID As Integer?) As CacheItem
		Dim sourceCacheItem = New CacheItem(Me.DeliveryFromDate, Me.DeliveryToDate, Me.DeliveryLocationID, Me.PurchaseOrderNo, Me.SupplierID)
		sourceCacheItem.DeliveryLocationID = DeliveryLocationID
		sourceCacheItem.PurchaseOrderNo = PurchaseOrderNo
		sourceCacheItem.SupplierID = SupplierID
		' Copying the cache metadata ties the derived item to the same cache entry ID, expiry and
		' procedure name as its source.
		sourceCacheItem.CacheItemID = Me.CacheItemID
		sourceCacheItem.CacheExpiryMins = Me.CacheExpiryMins
		sourceCacheItem.ExpiryDateTime = Me.ExpiryDateTime
		sourceCacheItem.ProcName = Me.ProcName
		sourceCacheItem.RootName = Me.RootName
		sourceCacheItem.RootDisplayName = Me.RootDisplayName
		sourceCacheItem.IsMaxRows = Me.IsMaxRows
		Dim filteredProc As CacheItem
		If ((Me.LinqParameters IsNot Nothing) AndAlso (Me.LinqParameters.Count > 0)) Then
			Dim newResultRows As IEnumerable(Of DataRow)
			Try
				' A row whose column is DBNull compares as Nothing, which Where treats as False,
				' so it is dropped whenever that filter is set. ToList runs the query inside
				' this Try.
				newResultRows = From row In Me.MasterData _
								Where ((Not sourceCacheItem.DeliveryLocationID.HasValue OrElse (row.Field(Of Integer?)(Fields.DELIVERYLOCATIONID) = sourceCacheItem.DeliveryLocationID)) AndAlso (Not sourceCacheItem.PurchaseOrderNo.HasValue OrElse (row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = sourceCacheItem.PurchaseOrderNo)) AndAlso (Not sourceCacheItem.SupplierID.HasValue OrElse (row.Field(Of Integer?)(Fields.SUPPLIERID) = sourceCacheItem.SupplierID))) _
								Select row
				newResultRows = newResultRows.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for PurchaseOrder_DeliveryCheckInList", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so an empty result gets Clone instead,
			' which carries the columns but no rows.
			If ((newResultRows IsNot Nothing) AndAlso (newResultRows.Count > 0)) Then
				sourceCacheItem.MasterData = newResultRows.CopyToDataTable
			Else
				sourceCacheItem.MasterData = Me.MasterData.Clone
			End If
		Else
			' Copy duplicates both schema and rows, so the new item does not share a DataTable
			' with the source.
			sourceCacheItem.MasterData = Me.MasterData.Copy
		End If
		filteredProc = sourceCacheItem
		Return filteredProc
	End Function

End Class    '-- CacheItem
End Namespace
