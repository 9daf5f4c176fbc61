' Immutable pair of Add and Edit flags, set only through its constructor.
Namespace PurchaseOrder_DeliveryCheckIn.Editor

Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean

  Public Sub New(ByVal Add As Boolean,
                 ByVal Edit As Boolean)

    Me.Add = Add
    Me.Edit = Edit

  End Sub
End Structure

End Namespace
