Imports CloudStreet.WinForms.Interfaces

Namespace ProductSelection.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' The selection product to show; Nothing opens the screen to add a new selection.
        ''' </summary>
        Public Property ProductID As Integer?

    End Class

End Namespace
