' Carries the two spawn flags the currency list exposes through ISpawnParameters, both starting as
' False.
Imports CloudStreet.WinForms.Interfaces

Namespace Currency.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
