' Holds two read-only flags, Add and Edit, set together when the structure is constructed.
Namespace SalesOrderLine_Dispatch.Editor
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public Sub New(Add As Boolean, Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub
    End Structure
End Namespace
