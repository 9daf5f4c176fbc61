' Names the columns of the VCIS sales order line list as string fields equal to their own names,
' for indexing result rows.
Namespace DAL.Silos.SalesOrderLine_VCISList
Public Module Fields
    Public CASEPRICEEXCVAT As String = "CASEPRICEEXCVAT"
    Public DISPATCHROTATIONNO As String = "DISPATCHROTATIONNO"
    Public ITEMQTY As String = "ITEMQTY"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
End Module
End Namespace
