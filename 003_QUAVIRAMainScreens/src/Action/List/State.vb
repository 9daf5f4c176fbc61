Namespace Action.List
  ''' <summary>
  ''' An immutable pair of filter flags that can be set only through the constructor. A default
  ''' State, as from a bare Dim, has both flags False.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasNoClientIDFilter As Boolean
    Public ReadOnly Property HasNoSupplierIDFilter As Boolean

    Public Sub New(ByVal HasNoClientIDFilter As Boolean, ByVal HasNoSupplierIDFilter As Boolean)
      _HasNoClientIDFilter = HasNoClientIDFilter
      _HasNoSupplierIDFilter = HasNoSupplierIDFilter
    End Sub

  End Structure
End Namespace
