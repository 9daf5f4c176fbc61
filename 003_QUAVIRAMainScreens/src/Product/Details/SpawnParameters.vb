' Carries the values passed when the product details screen is spawned, and turns
' HasSpawnCallValue on once a meaningful value is set.
Namespace Product.Details
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _IsProductNotesTab As Boolean? = False
  Private _ProductID As Integer? = Nothing

  Public Property IsProductNotesTab As Boolean? '<-- This is an example of a Parameter being passed in
    Get
      Return _IsProductNotesTab
    End Get
    Set(value As Boolean?)
      _IsProductNotesTab = value
      ' A Nothing value tests as False here, so only an explicit True sets the flag; setting False
      ' or Nothing never clears it.
      If value Then HasSpawnCallValue = True
    End Set
  End Property

  Public Property ProductID As Integer?
    Get
      Return _ProductID
    End Get
    Set(value As Integer?)
      _ProductID = value
      ' Any ProductID, including zero, sets the flag; assigning Nothing leaves the flag unchanged.
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
