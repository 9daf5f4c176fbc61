' Column names for status rows; ApplyLinq filters rows on ISUSEROPTION.
Namespace DAL.Silos.PurchaseOrderStatus

Public Module Fields

  Public ORDERSTATUSID As String = "ORDERSTATUSID"
  Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
  Public ISUSEROPTION As String = "ISUSEROPTION"

End Module

End Namespace
