Imports CloudStreet.WinForms.Interfaces

Namespace DBUserPassword.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _DBUserID As Integer? = Nothing
		Public Property DBUserID As Integer?
			Get
				Return _DBUserID
			End Get
			Set(value As Integer?)
				_DBUserID = value
				' Only a non-null ID marks the screen as spawned. Setting Nothing leaves
				' HasSpawnCallValue as it was.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
