' Publishes column-name strings as module-level fields, each holding its own field name.
Namespace DAL.Silos.SupplierPrice_ValidImport
Public Module Fields
    ''' <summary>
    ''' These are public and not ReadOnly, so any caller can reassign one and change the name for
    ''' all code that reads it.
    ''' </summary>
    Public BATCHPRICE As String = "BATCHPRICE"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public ISVALID As String = "ISVALID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERPRICEID As String = "SUPPLIERPRICEID"
    Public SUPPLIERQUOTENAME As String = "SUPPLIERQUOTENAME"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ROWNO As String = "ROWNO"
End Module
End Namespace
