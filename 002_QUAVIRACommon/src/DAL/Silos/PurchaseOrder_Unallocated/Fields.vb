' Lists the column names of the unallocated purchase order results as module-level strings, each
' equal to its own name, so callers can read fields by name; as fields rather than constants, they
' can be reassigned at run time.
Namespace DAL.Silos.PurchaseOrder_Unallocated
Public Module Fields
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public ISSELECTED As String = "ISSELECTED"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TOTALALLOCATEDAMT As String = "TOTALALLOCATEDAMT"
    Public TOTALINCCREDITEXCVAT As String = "TOTALINCCREDITEXCVAT"
    Public TOTALUNALLOCATEDAMT As String = "TOTALUNALLOCATEDAMT"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
End Module
End Namespace
