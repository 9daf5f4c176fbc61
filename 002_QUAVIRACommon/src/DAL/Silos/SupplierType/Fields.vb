' Column names of the supplier-type result, as public fields that any code can reassign.
Namespace DAL.Silos.SupplierType
Public Module Fields
    Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
    Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"
End Module
End Namespace
