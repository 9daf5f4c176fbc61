' Carries the purchase order line ID used to open the editor. Assigning a value also sets
' HasSpawnCallValue, which stays True even if the ID is later set back to Nothing.
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrderLine_StockReturn.Editor
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Sub New()
	End Sub

	Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _PurchaseOrderLineID As Integer?
	Public Property PurchaseOrderLineID As Integer?
		Get
			Return _PurchaseOrderLineID
		End Get
		Set(ByVal value As Integer?)
			_PurchaseOrderLineID = value
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
		End Set
	End Property

End Class
End Namespace
