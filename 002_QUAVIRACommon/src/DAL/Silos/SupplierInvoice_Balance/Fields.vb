' Column names of the supplier balance result set. CacheItem.ApplyLinq reads ISNOTRECONCILLED,
' SUPPLIERID, SUPPLIERTYPEID and ISACTIVE from each cached row by these names, so they must match
' the columns the query returns.
Namespace DAL.Silos.SupplierInvoice_Balance
Public Module Fields
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public ISNOTRECONCILLED As String = "ISNOTRECONCILLED"
    Public SUPPLIERBALANCE As String = "SUPPLIERBALANCE"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERTYPEID As String = "SUPPLIERTYPEID"
    Public SUPPLIERTYPENAME As String = "SUPPLIERTYPENAME"
    Public UNALLOCATEDINVOICEAMT As String = "UNALLOCATEDINVOICEAMT"
    Public UNALLOCATEDORDERAMT As String = "UNALLOCATEDORDERAMT"
    Public ISACTIVE As String = "ISACTIVE"
    Public LASTPURCHASEORDERDATE As String = "LASTPURCHASEORDERDATE"
    Public LASTUNALLOCATEDPURCHASEORDERDATE As String = "LASTUNALLOCATEDPURCHASEORDERDATE"
End Module
End Namespace
