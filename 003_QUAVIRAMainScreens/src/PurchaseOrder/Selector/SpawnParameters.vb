' Carries the values a caller passes when it opens the purchase order selector. Giving a value to
' the supplier ID or to the purchase order ID sets HasSpawnCallValue, which tells the screen that
' the caller supplied one.
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder.Selector

Public Class SpawnParameters
  Implements ISpawnParameters

  Public Sub New()
    HasSpawnCallValue = False
    HasVisibleFilterSpawnCallValue = False
    _Main_SupplierID = Nothing
    _PurchaseOrderID = Nothing
  End Sub

  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _Main_SupplierID As Integer?
  Public Property Main_SupplierID As Integer?
    Get
      Return _Main_SupplierID
    End Get
    Set(value As Integer?)
      _Main_SupplierID = value
      ' Assigning Nothing leaves the flag as it is, so setting 5 and then Nothing keeps
      ' HasSpawnCallValue True.
      If value.HasValue Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

  Private _PurchaseOrderID As Integer?
  Public Property PurchaseOrderID As Integer?
    Get
      Return _PurchaseOrderID
    End Get
    Set(value As Integer?)
      _PurchaseOrderID = value
      If value.HasValue Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

End Class

End Namespace
