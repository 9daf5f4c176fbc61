' Column-name strings for the client-invoice-summary list table; ApplyLinq reads five of them
' through row.Field. They are mutable module fields, so a reassignment anywhere changes the column
' that every later lookup uses.
Namespace DAL.Silos.SalesOrder_ClientInvoiceSummaryList
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public HASINVOICESUMMARY As String = "HASINVOICESUMMARY"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public SALEBYUID As String = "SALEBYUID"
    Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
    Public SCHEDULEDDISPATCHDATE As String = "SCHEDULEDDISPATCHDATE"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public SALEBYUSERINITIALS As String = "SALEBYUSERINITIALS"
  End Module
End Namespace
