' Holds only the two ISpawnParameters flags, both False by default. Configuration.Initialise casts
' whatever it receives to this type.
Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice.Editor

Namespace ExcelImport_SupplierPrice.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
