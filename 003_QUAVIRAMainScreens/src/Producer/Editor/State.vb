Namespace Producer.Editor
  ''' <summary>
  ''' Whether the dialog adds a new producer or edits an existing one, read-only once constructed.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

  End Structure
End Namespace
