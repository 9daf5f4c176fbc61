Imports CloudStreet.WinForms.Interfaces

Namespace WooCommerceImport.Details

    ''' <summary>
    ''' Opened from the menu with no values: the screen does not count as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
