' Carries optional values that preset the purchase order list when it is spawned. Each setter
' stores its value, and for a non-null value it also sets both ISpawnParameters flags to True, so
' a caller can tell that spawn values exist and that visible filters were supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder.List

	Public Class SpawnParameters
		Implements ISpawnParameters

		''' <summary>
		''' Both flags start False and the setters only ever set them to True. Assigning Nothing
		''' later does not clear them: setting OrderFromDate to a date and then back to Nothing
		''' leaves both flags True.
		''' </summary>
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _OrderFromDate As Date? = Nothing
		Public Property OrderFromDate As Date?
			Get
				Return _OrderFromDate
			End Get
			Set(value As Date?)
				_OrderFromDate = value
				If value.HasValue Then Me.HasSpawnCallValue = True
				If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
			End Set
		End Property

		Private _OrderToDate As Date? = Nothing
		Public Property OrderToDate As Date?
			Get
				Return _OrderToDate
			End Get
			Set(value As Date?)
				_OrderToDate = value
				If value.HasValue Then Me.HasSpawnCallValue = True
				If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
			End Set
		End Property

		Private _RelatedPurchaseOrderLineID As Integer? = Nothing
		Public Property RelatedPurchaseOrderLineID As Integer?
			Get
				Return _RelatedPurchaseOrderLineID
			End Get
			Set(value As Integer?)
				_RelatedPurchaseOrderLineID = value
				If value.HasValue Then Me.HasSpawnCallValue = True
				If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
			End Set
		End Property

		Private _RelatedPurchaseOrderNo As Integer? = Nothing
		Public Property RelatedPurchaseOrderNo As Integer?
			Get
				Return _RelatedPurchaseOrderNo
			End Get
			Set(value As Integer?)
				_RelatedPurchaseOrderNo = value
				If value.HasValue Then Me.HasSpawnCallValue = True
				If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
			End Set
		End Property

	End Class

End Namespace
