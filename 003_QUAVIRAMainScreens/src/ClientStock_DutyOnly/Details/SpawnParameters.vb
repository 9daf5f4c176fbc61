Imports CloudStreet.WinForms.Interfaces

Namespace ClientStock_DutyOnly.Details

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SalesOrderLineID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer?
            Get
                Return _SalesOrderLineID
            End Get
            Set(value As Integer?)
                _SalesOrderLineID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
