' Holds the two spawn flags the ISpawnParameters interface requires, both False from construction.
Imports CloudStreet.WinForms.Interfaces

Namespace ProductPriceImport.Details
Public Class SpawnParameters
	Implements ISpawnParameters

	''' <summary>
	''' Both flags start False until a caller sets them.
	''' </summary>
	Public Sub New()
		Me.HasSpawnCallValue = False
		Me.HasVisibleFilterSpawnCallValue = False
	End Sub

	Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
