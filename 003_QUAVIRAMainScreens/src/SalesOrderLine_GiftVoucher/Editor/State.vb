' Immutable value holding four flags about the editor's mode and the line's status. Each flag can
' be set only through the constructor, and a default State has all four False.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Namespace SalesOrderLine_GiftVoucher.Editor
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsConfirmedOrCancelled As Boolean
  Public ReadOnly Property IsNotWebShopSaleLocation As Boolean

  Public Sub New(Add As Boolean, Edit As Boolean, IsConfirmedOrCancelled As Boolean, IsNotWebShopSaleLocation As Boolean)

    Me.Add = Add
    Me.Edit = Edit
    Me.IsConfirmedOrCancelled = IsConfirmedOrCancelled
    Me.IsNotWebShopSaleLocation = IsNotWebShopSaleLocation

  End Sub

End Structure
End Namespace
