' Holds two read-only flags, Add and Edit, which can only be set through the constructor.
Namespace Stock_Add.Editor
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
      Me._Add = Add
      Me._Edit = Edit
    End Sub

  End Structure

End Namespace
