' Declares public module-level string variables such as CLIENTSTATEMENTID, ISPAYMENT and
' UNALLOCATEDAMT, each set to text equal to its own name.
Namespace DAL.Silos.ClientStatementReceipt
Public Module Fields
    Public CLIENTRECEIPTID As String = "CLIENTRECEIPTID"
    Public CLIENTSTATEMENTID As String = "CLIENTSTATEMENTID"
    Public ISPAYMENT As String = "ISPAYMENT"
    Public ISRECEIPT As String = "ISRECEIPT"
    Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"
    Public RECEIPTAMT As String = "RECEIPTAMT"
    Public RECEIPTDATETIME As String = "RECEIPTDATETIME"
    Public UNALLOCATEDAMT As String = "UNALLOCATEDAMT"
End Module
End Namespace
