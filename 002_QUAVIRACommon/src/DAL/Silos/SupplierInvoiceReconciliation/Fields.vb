' Holds the field names of supplier invoice reconciliation data as module-level strings, each one
' equal to its own name, so callers can refer to them without repeating literals.
Namespace DAL.Silos.SupplierInvoiceReconciliation

   ''' <summary>
   ''' These are Public variables, not constants, so any code can reassign them.
   ''' </summary>
   Public Module Fields
    Public ALLOCATEDAMT As String = "ALLOCATEDAMT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public INVOICEID As String = "INVOICEID"
    Public INVOICENO As String = "INVOICENO"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    Public TOTALINCVAT As String = "TOTALINCVAT"
    Public TOTALVAT As String = "TOTALVAT"
   End Module
End Namespace
