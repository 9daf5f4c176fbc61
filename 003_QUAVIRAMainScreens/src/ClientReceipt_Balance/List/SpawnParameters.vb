Imports CloudStreet.WinForms.Interfaces

Namespace ClientReceipt_Balance.List

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
