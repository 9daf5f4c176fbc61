' String constants for column names, each equal to its own identifier; they are public fields, not
' Const, so code can reassign them at run time.
Namespace DAL.Silos.SalesOrder_Unallocated
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public NETTOTALINCVAT As String = "NETTOTALINCVAT"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public TOTALALLOCATEDAMT As String = "TOTALALLOCATEDAMT"
    Public TOTALUNALLOCATEDAMT As String = "TOTALUNALLOCATEDAMT"
    Public ISSELECTED As String = "ISSELECTED"
End Module
End Namespace
