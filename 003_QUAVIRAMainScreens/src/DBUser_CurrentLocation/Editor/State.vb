' Immutable pair of flags saying whether the editor is adding a user or editing one.
Namespace DBUser_CurrentLocation.Editor
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(add As Boolean, edit As Boolean)
      _Add = add
      _Edit = edit
    End Sub

  End Structure
End Namespace
