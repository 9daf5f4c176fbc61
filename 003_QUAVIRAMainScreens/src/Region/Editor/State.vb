' Immutable pair of add and edit flags; BusinessLogic.GetState sets Add when no RegionID exists
' and Edit when one does.
Namespace Region.Editor

Public Structure State

    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property
    Private ReadOnly _Add As Boolean

    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property
    Private ReadOnly _Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)

        _Add = Add
        _Edit = Edit

    End Sub

End Structure
End Namespace
