' Names of the supplier-quote result columns; ApplyLinq in CacheItem reads five of them to match
' DataRow fields by name.
Namespace DAL.Silos.SupplierQuote
Public Module Fields
    ''' <summary>
    ''' These are plain public fields, so any code can reassign a name at run time.
    ''' </summary>
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public CURRENCYID As String = "CURRENCYID"
    Public ISACTIVE As String = "ISACTIVE"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERQUOTEID As String = "SUPPLIERQUOTEID"
    Public SUPPLIERQUOTENAME As String = "SUPPLIERQUOTENAME"
    Public ISBONDED As String = "ISBONDED"
    Public SUPPLIERPRICECOUNT As String = "SUPPLIERPRICECOUNT"
End Module
End Namespace
