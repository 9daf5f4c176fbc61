' Immutable snapshot of four flags describing the editor's mode, set once through the constructor
' and exposed as read-only properties.
Namespace Address.Editor
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasNoClientID As Boolean
  Public ReadOnly Property HasNoPostcode As Boolean

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoClientID As Boolean, ByVal HasNoPostcode As Boolean)
    _Add = Add
    _Edit = Edit
    _HasNoClientID = HasNoClientID
    _HasNoPostcode = HasNoPostcode
  End Sub

End Structure
End Namespace
