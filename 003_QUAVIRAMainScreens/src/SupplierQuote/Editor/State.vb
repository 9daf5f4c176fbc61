' Immutable pair of flags, Add and Edit, set only through the constructor.
Option Explicit On
Option Infer Off
Option Strict On

Namespace SupplierQuote.Editor

Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub
End Structure

End Namespace
