' Carries two spawn flags for this list, both False unless the caller sets them.
Imports CloudStreet.WinForms.Interfaces

Namespace SupplierInvoice_Balance.List
    Public Class SpawnParameters : Implements ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class
End Namespace
