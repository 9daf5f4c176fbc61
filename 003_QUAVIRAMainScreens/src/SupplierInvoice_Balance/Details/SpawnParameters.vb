' Carries the supplier that a spawned balance details screen should open for, and flags that a
' spawn value was supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace SupplierInvoice_Balance.Details
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  '----------------------------------------------
  Dim _SupplierID As Integer? = Nothing
  Public Property SupplierID As Integer?
    Get
      Return _SupplierID
    End Get
    Set(ByVal value As Integer?)
      _SupplierID = value
      ' Only a non-null supplier sets the flag, so assigning Nothing later leaves it True.
      If value IsNot Nothing Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

End Class
End Namespace
