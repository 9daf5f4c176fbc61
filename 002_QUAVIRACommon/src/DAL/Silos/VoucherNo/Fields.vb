' Holds VoucherNo field-name strings, each value spelled the same as its member name; they are
' Public module variables, not constants, so they can be reassigned.
Namespace DAL.Silos.VoucherNo
Public Module Fields
  Public CLIENTNAME As String = "CLIENTNAME"
  Public VALUEREMAINING As String = "VALUEREMAINING"
  Public VOUCHERNO As String = "VOUCHERNO"
  Public VOUCHERNOTEXT As String = "VOUCHERNOTEXT"
  Public VOUCHERVALUE As String = "VOUCHERVALUE"
  Public WOOCOMMERCEVOUCHERNO As String = "WOOCOMMERCEVOUCHERNO"
End Module
End Namespace
