' Immutable set of four flags describing the editor's add or edit mode, postcode presence and
' client-address-update choice, all fixed by the constructor.
Namespace Address_SalesOrderDelivery.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoPostcode As Boolean
        Public ReadOnly Property IsNotClientAddressUpdate As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoPostcode As Boolean, IsNotClientAddressUpdate As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoPostcode = HasNoPostcode
        Me.IsNotClientAddressUpdate = IsNotClientAddressUpdate
    End Sub
End Structure
End Namespace
