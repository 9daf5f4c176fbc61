Imports CloudStreet.WinForms.Interfaces

Namespace ProductSelection.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Gets or sets whether the screen has been called from another screen.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Gets or sets whether the screen is called from another screen with the option "Show Filters".
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
