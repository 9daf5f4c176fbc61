Imports CloudStreet.WinForms.Interfaces

Namespace SupplierInvoice_Allocation.List

    ''' <summary>
    ''' Opened from the menu only, with no values: the list does not count as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
