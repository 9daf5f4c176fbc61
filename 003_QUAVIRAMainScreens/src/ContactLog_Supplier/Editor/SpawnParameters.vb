Imports CloudStreet.WinForms.Interfaces

Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' What a caller passes when it opens the screen. Setting any value marks the screen as spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False; only the setters below turn it on, and nothing in this class turns it back
        ''' off.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Neither setter touches this flag, so it stays False unless a caller sets it itself.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ContactLogID As Integer? = Nothing
        Public Property ContactLogID As Integer?
            Get
                Return _ContactLogID
            End Get
            Set(value As Integer?)
                _ContactLogID = value
                ' The flag is set even when value is Nothing, so it records that a setter ran, not
                ' that an ID was supplied.
                HasSpawnCallValue = True
            End Set
        End Property

        Private _SupplierID As Integer? = Nothing
        Public Property SupplierID As Integer?
            Get
                Return _SupplierID
            End Get
            Set(value As Integer?)
                _SupplierID = value
                HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
