' Holds one cached result of the delivery check-in list query. It carries the six filter values
' that become stored-procedure parameters, and MasterData holds the rows returned. SQLParameters
' turns the filters into input parameters. ApplyLinq builds a fresh item that shares this item's
' cache metadata but holds only the rows matching four of the filters, so the cached item keeps
' its full table.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "
	''' <summary>
	''' Each filter is nullable; in ApplyLinq an argument of Nothing leaves that column unfiltered.
	''' </summary>
	Public Property DeliveryLocationID As Integer?
	Public Property PurchaseOrderID As Integer?
	Public Property PurchaseOrderNo As Integer?
	Public Property SupplierID As Integer?
	''' <summary>
	''' The two dates go only to the stored procedure; ApplyLinq carries them over to the copy but
	''' never filters rows by them.
	''' </summary>
	Public Property DeliveryFromDate As Date?
	Public Property DeliveryToDate As Date?
#End Region


	''' <summary>
	''' SQL Parameters
	''' </summary> 
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' Built anew on every read, so each call returns new SqlParameter objects whose names
			' must match the stored procedure's parameter names.
			Dim parameters = New List(Of SqlParameter)
			parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))

			Return parameters
		End Get
	End Property

	''' <summary>
	''' Linq Parameters for use in Filtereing
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			' Holds the same six parameters as SQLParameters; ApplyLinq only checks that this list
			' is non-empty before filtering.
			Dim parameters = New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
		' Do not remove;  Needed for creation from class that requires new()
	End Sub

	Public Sub New(
	ByVal DeliveryLocationID As Integer?,
	ByVal PurchaseOrderID As Integer?,
	ByVal PurchaseOrderNo As Integer?,
	ByVal SupplierID As Integer?,
	ByVal DeliveryFromDate As Date?,
	ByVal DeliveryToDate As Date?
		)
		Me.DeliveryLocationID = DeliveryLocationID
		Me.PurchaseOrderID = PurchaseOrderID
		Me.PurchaseOrderNo = PurchaseOrderNo
		Me.SupplierID = SupplierID
		Me.DeliveryFromDate = DeliveryFromDate
		Me.DeliveryToDate = DeliveryToDate

	End Sub


	''' <summary>
	''' Returns a new item whose first four filters are the arguments and whose dates are kept from
	''' this item. Its MasterData holds only this item's rows matching each non-Nothing argument.
	''' Inside this method the bare names refer to the arguments, which is why the item's own values
	''' are read through Me.
	''' </summary>
	Public Function ApplyLinq(
	ByVal DeliveryLocationID As Integer?,
	ByVal PurchaseOrderID As Integer?,
	ByVal PurchaseOrderNo As Integer?,
	ByVal SupplierID As Integer?
		) As CacheItem

		Dim linqCacheItem = New CacheItem(
			Me.DeliveryLocationID,
			Me.PurchaseOrderID,
			Me.PurchaseOrderNo,
			Me.SupplierID,
			Me.DeliveryFromDate,
			Me.DeliveryToDate
			)


		linqCacheItem.DeliveryLocationID = DeliveryLocationID
		linqCacheItem.PurchaseOrderID = PurchaseOrderID
		linqCacheItem.PurchaseOrderNo = PurchaseOrderNo
		linqCacheItem.SupplierID = SupplierID


		' Copy standard cache attributes
		linqCacheItem.CacheItemID = CacheItemID
		linqCacheItem.CacheExpiryMins = CacheExpiryMins
		linqCacheItem.ExpiryDateTime = ExpiryDateTime
		linqCacheItem.ProcName = ProcName
		linqCacheItem.RootName = RootName
		linqCacheItem.RootDisplayName = RootDisplayName
		linqCacheItem.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)

			Try
				' Each condition passes when its argument is Nothing, so Nothing widens the
				' filter; for example PurchaseOrderID 5 with the other three Nothing keeps only
				' rows whose PURCHASEORDERID is 5.
				rows = From row In MasterData
				Where (DeliveryLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.DELIVERYLOCATIONID) = DeliveryLocationID) _
							AndAlso (PurchaseOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.PURCHASEORDERID) = PurchaseOrderID) _
							AndAlso (PurchaseOrderNo Is Nothing OrElse row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = PurchaseOrderNo) _
							AndAlso (SupplierID Is Nothing OrElse row.Field(Of Integer?)(Fields.SUPPLIERID) = SupplierID)
				Select row
				' ToList runs the deferred query here inside the Try, so a missing column or wrong
				' type fails now and is wrapped with the list's name rather than surfacing later.
				rows = rows.ToList()

			Catch ex As Exception
				Throw New Exception("Linq filtering exception for PurchaseOrderLine_DeliveryCheckInList", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives an
			' empty table with the same columns.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				linqCacheItem.MasterData = rows.CopyToDataTable
			Else
				linqCacheItem.MasterData = MasterData.Clone
			End If
		Else
			' Copy duplicates the rows, so the returned item does not share a table with the
			' cached one.
			linqCacheItem.MasterData = MasterData.Copy
		End If

		Return linqCacheItem

	End Function

End Class
End Namespace
