' Exposes four public string fields, each holding its own upper-case name. They are fields, not
' constants, so they can be reassigned.
Namespace DAL.Silos.BondedPickListType
Public Module Fields
    Public BONDEDPICKLISTTYPEID As String = "BONDEDPICKLISTTYPEID"
    Public BONDEDPICKLISTTYPENAME As String = "BONDEDPICKLISTTYPENAME"
    Public HASCLIENT As String = "HASCLIENT"
    Public HASTOLOCATION As String = "HASTOLOCATION"

End Module
End Namespace
