' Column names of the pick list result set, each value equal to its member name, used as keys when
' reading row fields.
Option Explicit On

Namespace DAL.Silos.SalesOrderLine_PickList
Public Module Fields
    Public DEFAULTDISPATCHSTOCKLOCATIONNAME As String = "DEFAULTDISPATCHSTOCKLOCATIONNAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public NOTES As String = "NOTES"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public PARENTPRODUCTFULLNAME As String = "PARENTPRODUCTFULLNAME"
    Public PARENTPRODUCTID As String = "PARENTPRODUCTID"

End Module
End Namespace
