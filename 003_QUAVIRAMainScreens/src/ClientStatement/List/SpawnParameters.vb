Imports CloudStreet.WinForms.Interfaces


Namespace ClientStatement.List

    ''' <summary>
    ''' Both flags default to False, so a list opened with no values set by a caller acts as not
    ''' spawned and does not force its filters visible.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Gets or sets whether the ClientStatement.List has been called from another screen.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue


        ''' <summary>
        ''' Gets or sets whether the ClientStatement.List is being called from another screen
        ''' with the option "Show Filters".
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
