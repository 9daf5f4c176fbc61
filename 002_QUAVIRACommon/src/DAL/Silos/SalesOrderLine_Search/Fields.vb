' Column names in the SalesOrderLine_Search result set; ApplyLinq reads the CLIENTID,
' SALESORDERLINEID and STOCKTYPEID columns by these names.
Namespace DAL.Silos.SalesOrderLine_Search
Public Module Fields
Public CLIENTID As String = "CLIENTID"
Public ORDERDATETIME As String = "ORDERDATETIME"
Public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
Public SALESORDERLINEID As String = "SALESORDERLINEID"
Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
Public STOCKTYPEID As String = "STOCKTYPEID"
Public PRODUCTCODE As String = "PRODUCTCODE"
End Module
End Namespace
