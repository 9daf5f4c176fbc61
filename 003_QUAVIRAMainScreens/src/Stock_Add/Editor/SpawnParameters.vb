' Holds optional depot, product and stock location IDs given to the add-stock editor when it is
' opened, and records through HasSpawnCallValue whether any of them was supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Add.Editor

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Sub New()

        End Sub


        ''' <summary>
        ''' Both flags start False. Nothing in this class ever sets HasVisibleFilterSpawnCallValue,
        ''' and HasSpawnCallValue only ever moves to True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


        Private _LocationID As Integer? = Nothing
        Public Property LocationID As Integer?
            Get
                Return Me._LocationID
            End Get
            Set(value As Integer?)
                Me._LocationID = value
                ' Assigning Nothing never clears the flag: setting LocationID to 5 and then to
                ' Nothing leaves LocationID empty but HasSpawnCallValue still True. The ProductID
                ' and StockLocationID setters follow the same rule.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _ProductID As Integer? = Nothing
        Public Property ProductID As Integer?
            Get
                Return Me._ProductID
            End Get
            Set(value As Integer?)
                Me._ProductID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _StockLocationID As Integer? = Nothing
        Public Property StockLocationID As Integer?
            Get
                Return Me._StockLocationID
            End Get
            Set(value As Integer?)
                Me._StockLocationID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
