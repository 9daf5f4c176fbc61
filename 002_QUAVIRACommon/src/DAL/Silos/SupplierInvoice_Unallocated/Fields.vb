' Column names expected in the unallocated supplier invoice result set, held as public string
' fields whose values equal their names.
Namespace DAL.Silos.SupplierInvoice_Unallocated
Public Module Fields
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public INVOICEID As String = "INVOICEID"
    Public INVOICENO As String = "INVOICENO"
    Public ISSELECTED As String = "ISSELECTED"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TOTALALLOCATEDAMT As String = "TOTALALLOCATEDAMT"
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    Public TOTALUNALLOCATEDAMT As String = "TOTALUNALLOCATEDAMT"
End Module
End Namespace
