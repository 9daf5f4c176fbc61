Imports CloudStreet.WinForms.Interfaces

Namespace DBUser.List

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _UserRoleID As Integer? = Nothing
        Public Property UserRoleID As Integer?
            Get
                Return _UserRoleID
            End Get
            Set(value As Integer?)
                _UserRoleID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
