' Four read-only flags describe the editor's state: add, edit, and whether a client ID and a
' receipt ID are present. The constructor sets them, and no shown code changes them afterwards.
Namespace ClientPayment.Editor

Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasClientID As Boolean
  Public ReadOnly Property HasClientReceiptID As Boolean
  ' ========================================================================
  Public Sub New(ByVal Add As Boolean, Edit As Boolean, HasClientID As Boolean, HasClientReceiptID As Boolean)
    ' ========================================================================
    Me.Add = Add
    Me.Edit = Edit
    Me.HasClientID = HasClientID
    Me.HasClientReceiptID = HasClientReceiptID
  End Sub

End Structure
End Namespace
