' Spawn flags for the colour list screen; both default to False unless a caller sets them.
Imports CloudStreet.WinForms.Interfaces

Namespace Colour.List
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
