Namespace ProductList.Details
  ''' <summary>
  ''' Grid and filter snapshot, read-only once constructed.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' The two ReadOnly auto-properties can be assigned only in this constructor, so each value is
    ''' fixed at construction, and a default State has both flags False.
    ''' </summary>
    Public Sub New(ByVal HasInvalidGrid As Boolean, ByVal IsNotUserProductFilter As Boolean)
      Me.HasInvalidGrid = HasInvalidGrid
      Me.IsNotUserProductFilter = IsNotUserProductFilter
    End Sub

    Public ReadOnly Property [HasInvalidGrid] As Boolean
    Public ReadOnly Property [IsNotUserProductFilter] As Boolean

  End Structure
End Namespace
