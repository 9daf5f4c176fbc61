' Read-only value that bundles add, edit and sent flags, set once through the constructor.
Namespace ClientStatement.Details
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsSent As Boolean

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsSent As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.IsSent = IsSent

  End Sub

End Structure
End Namespace
