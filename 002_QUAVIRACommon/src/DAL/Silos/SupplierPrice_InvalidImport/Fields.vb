' Column names of the returned rows, kept as public variables so callers can read table columns
' without repeating the strings.
Namespace DAL.Silos.SupplierPrice_InvalidImport
  Public Module Fields
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ROWNO As String = "ROWNO"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERPRICEID As String = "SUPPLIERPRICEID"
    Public SUPPLIERQUOTENAME As String = "SUPPLIERQUOTENAME"
  End Module
End Namespace
