' Holds the column names of the reconciliation result set as shared strings, which
' CacheItem.ApplyLinq uses to read row values while filtering. Each value equals its member name.
' The members are writable fields rather than constants, so reassigning one changes every lookup
' that uses it.
Namespace DAL.Silos.ClientReceiptReconciliation
  Public Module Fields
    Public ALLOCATEDAMT As String = "ALLOCATEDAMT"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTRECEIPTID As String = "CLIENTRECEIPTID"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public ISPAYMENT As String = "ISPAYMENT"
    Public ISRECEIPT As String = "ISRECEIPT"
    Public LOCATIONID As String = "LOCATIONID"
    Public NETTOTALINCVAT As String = "NETTOTALINCVAT"
    Public PAYMENTMETHODID As String = "PAYMENTMETHODID"
    Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"
    Public RECEIPTAMT As String = "RECEIPTAMT"
    Public RECEIPTDATETIME As String = "RECEIPTDATETIME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public VOUCHERNO As String = "VOUCHERNO"
    Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
    Public ISWWAGENCY As String = "ISWWAGENCY"
  End Module
End Namespace
