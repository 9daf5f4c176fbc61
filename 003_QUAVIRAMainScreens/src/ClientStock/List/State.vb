' Read-only value, fixed at construction, recording whether the grid has no data.
Namespace ClientStock.List
Public Structure State
    Public ReadOnly Property HasNoGridData As Boolean
    Public Sub New(ByVal HasNoGridData As Boolean)
        Me.New()
        Me.HasNoGridData = HasNoGridData
    End Sub
End Structure
End Namespace
