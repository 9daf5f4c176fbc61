' Declares public module-level string variables for upper-case names such as CLIENTID and
' RECEIPTAMT, each initialised to text identical to its own name.
Namespace DAL.Silos.ClientReceipt_Unallocated
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTRECEIPTID As String = "CLIENTRECEIPTID"
    Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"
    Public RECEIPTAMT As String = "RECEIPTAMT"
    Public RECEIPTDATETEXT As String = "RECEIPTDATETEXT"
    Public TOTALALLOCATEDAMT As String = "TOTALALLOCATEDAMT"
    Public TOTALUNALLOCATEDAMT As String = "TOTALUNALLOCATEDAMT"
    Public ISSELECTED As String = "ISSELECTED"
End Module
End Namespace
