' A read-only value that records whether the grid has no data, set only through its constructor.
Namespace SupplierPrice.List
Public Structure State

#Region " Read only properties "

    Public ReadOnly Property HasNoGridData As Boolean

#End Region

#Region " Constructors "

    Public Sub New(
        ByVal HasNoGridData As Boolean)

        _HasNoGridData = HasNoGridData

    End Sub

#End Region

End Structure
End Namespace
