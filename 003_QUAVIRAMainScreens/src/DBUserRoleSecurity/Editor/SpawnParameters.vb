Imports CloudStreet.WinForms.Interfaces

Namespace DBUserRoleSecurity.Editor

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _UserRoleSecurityID As Integer? = Nothing
        Public Property UserRoleSecurityID As Integer?
            Get
                Return _UserRoleSecurityID
            End Get
            Set(value As Integer?)
                _UserRoleSecurityID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
