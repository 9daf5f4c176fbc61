' Column names of the payment-method result set; the three flag columns drive ApplyLinq's row
' filter.
Namespace DAL.Silos.PaymentMethod
Public Module Fields

    Public ISINSERTABLE As String = "ISINSERTABLE"
    Public ISNONVOUCHER As String = "ISNONVOUCHER"
    Public ISPROCESS As String = "ISPROCESS"
    Public PAYMENTMETHODID As String = "PAYMENTMETHODID"
    Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"

End Module
End Namespace
