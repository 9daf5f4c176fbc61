' Supplies the two spawn flags that CloudStreet's spawn-parameter interface requires, and both
' start as False.
Namespace SupplierPriceImport.Details
Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
