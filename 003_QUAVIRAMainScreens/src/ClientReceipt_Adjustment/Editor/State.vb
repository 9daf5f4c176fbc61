' Holds two read-only flags, Add and Edit, which only the constructor sets; a default instance has
' both False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace ClientReceipt_Adjustment.Editor
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub
    End Structure
End Namespace
