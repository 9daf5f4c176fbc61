' Immutable value holding two read-only flags, Add and Edit, set together by its constructor.
Namespace SupplierInvoice_Balance.Details
Public Structure State

    ReadOnly Property Add As Boolean
    ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub

End Structure
End Namespace
