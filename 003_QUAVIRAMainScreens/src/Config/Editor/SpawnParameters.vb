Imports CloudStreet.WinForms.Interfaces

Namespace Config.Editor

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ConfigID As Integer? = Nothing
        Public Property ConfigID As Integer?
            Get
                Return _ConfigID
            End Get
            Set(value As Integer?)
                _ConfigID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
