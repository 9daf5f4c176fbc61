Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Move.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Setting a value also raises HasSpawnCallValue, while setting Nothing leaves that flag as
        ''' it was; this setter never lowers it back to False.
        ''' </summary>
        Private _CurrentStockID As Integer? = Nothing
        Public Property CurrentStockID As Integer?
            Get
                Return Me._CurrentStockID
            End Get
            Set(value As Integer?)
                Me._CurrentStockID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
