' Column-name strings for the client-invoice-summary report table: the summary ID, TOTALTYPE, and
' the EXCVAT, VAT and INCVAT columns.
Namespace DAL.Silos.SalesOrder_ClientInvoiceSummaryReport
  Public Module Fields
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public EXCVAT As String = "EXCVAT"
    Public INCVAT As String = "INCVAT"
    Public TOTALTYPE As String = "TOTALTYPE"
    Public VAT As String = "VAT"
  End Module
End Namespace
