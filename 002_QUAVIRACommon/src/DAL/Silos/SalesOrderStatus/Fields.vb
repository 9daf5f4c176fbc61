' Names the two order status columns, ID and name, as strings.
Namespace DAL.Silos.SalesOrderStatus
Public Module Fields
    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
End Module
End Namespace
