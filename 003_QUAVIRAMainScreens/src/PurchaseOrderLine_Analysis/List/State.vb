' Immutable snapshot recording whether the grid currently holds no data.
Namespace PurchaseOrderLine_Analysis.List
Public Structure State

	Public ReadOnly Property HasNoGridData As Boolean

	Sub New(ByVal HasNoGridData As Boolean)
		Me.HasNoGridData = HasNoGridData
	End Sub

End Structure
End Namespace
