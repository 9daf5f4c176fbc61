' Column names of the client balance result set, held as shared strings so callers can index
' DataTable rows without repeating literals.
Namespace DAL.Silos.ClientReceipt_Balance
Public Module Fields
  Public CLIENTBALANCE As String = "CLIENTBALANCE"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public CREDITLIMIT As String = "CREDITLIMIT"
  Public CREDITLIMITREMAINING As String = "CREDITLIMITREMAINING"
  Public UNALLOCATEDINVOICEAMT As String = "UNALLOCATEDINVOICEAMT"
  Public UNALLOCATEDRECEIPTAMT As String = "UNALLOCATEDRECEIPTAMT"
End Module
End Namespace
