' Carries optional address and sales order IDs for opening the editor, and records when either one
' has been supplied, so callers can tell that a spawn call carried values.
Imports CloudStreet.WinForms.Interfaces


Namespace Address_SalesOrderInvoice.Editor

Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _AddressID As Integer? = Nothing
	Private _SalesOrderID As Integer? = Nothing


	Public Property AddressID() As Integer?
		Get
			Return _AddressID
		End Get
		Set(ByVal value As Integer?)
			_AddressID = value
			' Assigning Nothing leaves the flag unchanged, so once either ID has been set, the
			' flag stays True even if both IDs are cleared later.
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property

	Public Property SalesOrderID() As Integer?
		Get
			Return _SalesOrderID
		End Get
		Set(ByVal value As Integer?)
			_SalesOrderID = value
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property
End Class

End Namespace
