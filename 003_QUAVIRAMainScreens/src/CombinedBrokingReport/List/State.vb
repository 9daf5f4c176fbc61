' Immutable value recording whether the grid has no data, fixed at construction.
Namespace CombinedBrokingReport.List
Public Structure State
  Sub New(ByVal HasNoGridData As Boolean)
    Me.HasNoGridData = HasNoGridData
  End Sub
  ReadOnly Property HasNoGridData As Boolean
End Structure
End Namespace
