' Carries an optional product ID for opening the stock-total list, and raises both spawn flags
' when a value is supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Total.List
Public Class SpawnParameters : Implements ISpawnParameters

#Region " Properties "

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ProductID As Integer? = Nothing
	Public Property ProductID As Integer?
		Get
			Return _ProductID
		End Get
		Set(value As Integer?)
			_ProductID = value
			' Assigning Nothing never resets the flags, so once a value has been set they stay
			' True.
			If value.HasValue Then HasSpawnCallValue = True
			If value.HasValue Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

#End Region

End Class
End Namespace
