Imports CloudStreet.WinForms.Interfaces

Namespace StockTake.Details
    ''' <summary>
    ''' Optional values passed in when the stock take details screen is spawned.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Can be Nothing, True or False. Nothing in this class reads it.
        ''' </summary>
        Public Property IsMainTab As Boolean?

        Private _ProductID As Integer? = Nothing
        Public Property ProductID As Integer?
            Get
                Return Me._ProductID
            End Get
            Set(value As Integer?)
                Me._ProductID = value
                ' Setting a value raises HasSpawnCallValue, but setting Nothing never lowers it.
                ' ProductID = 5 followed by ProductID = Nothing leaves the flag True with no
                ' product.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _StocktakeID As Integer? = Nothing
        Public Property StocktakeID As Integer?
            Get
                Return Me._StocktakeID
            End Get
            Set(value As Integer?)
                Me._StocktakeID = value
                ' Same rule as ProductID, so giving either ID once keeps the flag set.
                ' HasVisibleFilterSpawnCallValue is never changed by this class.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
