Imports CloudStreet.WinForms.Interfaces

Namespace StockTake.Editor
    ''' <summary>
    ''' Carries the LocationID that RefreshControls preselects on a first load.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _LocationID As Integer? = Nothing
        ''' <summary>
        ''' Setting a value marks HasSpawnCallValue True, and setting Nothing afterwards leaves it
        ''' True. Example: LocationID = 5 then Nothing gives Nothing, with HasSpawnCallValue still
        ''' True.
        ''' </summary>
        Public Property LocationID As Integer?
            Get
                Return Me._LocationID
            End Get
            Set(value As Integer?)
                Me._LocationID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
