' Carries the values passed when the editor is opened, and records whether any of them was
' supplied.
Namespace SalesOrderLine_Bonded.Editor
Public Class SpawnParameters
	Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	''' <summary>
	''' No setter in this class changes this flag; it keeps whatever callers assign.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _SalesOrderID As Integer? = Nothing
	Public Property SalesOrderID As Integer?
		Get
			Return Me._SalesOrderID
		End Get
		Set(value As Integer?)
			Me._SalesOrderID = value
			' Setting Nothing leaves the flag as it was, so once true it stays true for the life
			' of this object.
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property

	Private _SalesOrderLineID As Integer? = Nothing
	Public Property SalesOrderLineID As Integer?
		Get
			Return Me._SalesOrderLineID
		End Get
		Set(value As Integer?)
			Me._SalesOrderLineID = value
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
