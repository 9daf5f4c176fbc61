' Implements ISpawnParameters with two flags, both False by default; Initialise stores the
' instance in Configuration.SpawnParameters.
Imports CloudStreet.WinForms.Interfaces

Namespace ExcelImport_ProductPrice.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
