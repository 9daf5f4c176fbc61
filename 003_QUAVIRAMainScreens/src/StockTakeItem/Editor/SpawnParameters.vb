Imports CloudStreet.WinForms.Interfaces

Namespace StockTakeItem.Editor

    ''' <summary>
    ''' Any setter given a value sets HasSpawnCallValue. Setting Nothing never clears it back, so it
    ''' records that at least one value was ever passed.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Properties"

        ''' <summary>
        ''' HasSpawnCallValue starts False and only becomes True through the four setters below.
        ''' HasVisibleFilterSpawnCallValue is never touched by any setter, so it changes only when
        ''' assigned directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Each property has its own backing field, so the setter can add the flag logic while the
        ''' getter returns the stored value unchanged.
        ''' </summary>
        Private _LocationID As Integer?
        Public Property LocationID As Integer?
            Get
                Return _LocationID
            End Get
            Set(value As Integer?)
                ' The value is stored before the flag is checked. Setting 5 and then Nothing
                ' leaves LocationID as Nothing but HasSpawnCallValue as True.
                _LocationID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _ProductID As Integer?
        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(value As Integer?)
                _ProductID = value
                ' ProductID follows the same rule: any value with HasValue sets the shared flag,
                ' whichever property received it.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StockLocationID As Integer?
        Public Property StockLocationID As Integer?
            Get
                Return _StockLocationID
            End Get
            Set(value As Integer?)
                _StockLocationID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StocktakeID As Integer?
        Public Property StocktakeID As Integer?
            Get
                Return _StocktakeID
            End Get
            Set(value As Integer?)
                ' StocktakeID follows the same rule. A value set on any one of the four properties
                ' is enough to make HasSpawnCallValue True for the whole object.
                _StocktakeID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
