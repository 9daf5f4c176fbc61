' Immutable value that records whether the bonded stock grid has no data.
Namespace BondedStock.List

    Public Structure State

        Public Sub New(ByVal HasNoGridData As Boolean)
            Me.HasNoGridData = HasNoGridData
        End Sub

        Public ReadOnly Property HasNoGridData As Boolean

    End Structure

End Namespace
