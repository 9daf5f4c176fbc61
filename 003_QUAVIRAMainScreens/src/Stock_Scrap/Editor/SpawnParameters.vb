' Carries the stock ID that a caller passes when opening the editor, and setting a non-null ID
' also raises HasSpawnCallValue.
Namespace Stock_Scrap.Editor
	Public Class SpawnParameters
		Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _currentStockID As Integer? = Nothing
		Public Property CurrentStockID As Integer?
			Get
				Return _currentStockID
			End Get
			Set(value As Integer?)
				_currentStockID = value
				' Assigning Nothing afterwards does not reset the flag.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
