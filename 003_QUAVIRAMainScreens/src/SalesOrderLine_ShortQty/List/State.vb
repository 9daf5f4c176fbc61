Namespace SalesOrderLine_ShortQty.List
  ''' <summary>
  ''' Immutable: only the constructor sets HasNoGridData, and the default structure value leaves it
  ''' False.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal hasNoGridData As Boolean)
      Me.HasNoGridData = hasNoGridData
    End Sub

    Public ReadOnly Property [HasNoGridData] As Boolean

  End Structure
End Namespace
