' Carries the group id a caller supplies when opening the editor, and flags that a spawn value was
' given.
Imports CloudStreet.WinForms.Interfaces

Namespace ClientPriceGroup.Editor
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientPriceGroupID As Integer? = Nothing

	Public Property ClientPriceGroupID As Integer?
		Get
			Return _ClientPriceGroupID
		End Get
		Set(value As Integer?)
			_ClientPriceGroupID = value
			' Setting Nothing leaves the flag as it was. Once the flag is true, nothing here
			' resets it.
			If value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property
End Class
End Namespace
