' Holds VATType field-name strings, each value spelled the same as its member name.
Namespace DAL.Silos.VATType
Public Module Fields
  Public SORTORDER As String = "SORTORDER"
  Public VATTYPEID As String = "VATTYPEID"
  Public VATTYPENAME As String = "VATTYPENAME"
End Module
End Namespace
