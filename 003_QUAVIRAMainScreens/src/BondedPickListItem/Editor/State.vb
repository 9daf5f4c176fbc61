' Immutable value holding the Add, Edit and IsConfirmed flags, which can be set only through its
' constructor.
Namespace BondedPickListItem.Editor
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsConfirmed As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsConfirmed As Boolean)
            _Add = Add
            _Edit = Edit
            _IsConfirmed = IsConfirmed
        End Sub

    End Structure
End Namespace
