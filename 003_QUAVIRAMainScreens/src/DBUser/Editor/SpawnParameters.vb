Imports CloudStreet.WinForms.Interfaces

Namespace DBUser.Editor

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DBUserID As Integer? = Nothing
        Public Property DBUserID As Integer?
            Get
                Return _DBUserID
            End Get
            Set(value As Integer?)
                _DBUserID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
