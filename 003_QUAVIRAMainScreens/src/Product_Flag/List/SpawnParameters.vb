' Carries two spawn flags, both starting False, that a caller hands over through the
' ISpawnParameters interface.
Namespace Product_Flag.List

  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  End Class

End Namespace
