' Immutable pair of flags recording whether the editor is adding a new purchase order or editing
' one.
Option Explicit On
Option Infer On

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub

End Structure
End Namespace
