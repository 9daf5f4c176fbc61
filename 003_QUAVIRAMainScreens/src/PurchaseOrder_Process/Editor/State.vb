' State is an immutable value holding four flags for the editor. It is set once through its
' constructor and read through read-only properties.
Namespace PurchaseOrder_Process.Editor
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsConfirmed As Boolean
    Public ReadOnly Property IsNotInBondDeliveryOrIsConfirmed As Boolean

    ''' <summary>
    ''' Each argument is copied unchanged into the property of the same name.
    ''' </summary>
    Public Sub New(Add As Boolean, _
                   Edit As Boolean, _
                   IsConfirmed As Boolean, _
                   IsNotInBondDeliveryOrIsConfirmed As Boolean)
      Me.Add = Add
      Me.Edit = Edit
      Me.IsConfirmed = IsConfirmed
      Me.IsNotInBondDeliveryOrIsConfirmed = IsNotInBondDeliveryOrIsConfirmed
    End Sub
  End Structure
End Namespace
