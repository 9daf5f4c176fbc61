' Value type holding one read-only flag, HasInvalidGrid, set only through its constructor.
Namespace ClientStatement.List
  Public Structure State

    Public Sub New(ByVal HasInvalidGrid As Boolean)

      Me.HasInvalidGrid = HasInvalidGrid
    End Sub

    Public ReadOnly Property [HasInvalidGrid] As Boolean

  End Structure
End Namespace
