' Column names of the pending sales order line result set, used as keys when reading rows;
' ApplyLinq in CacheItem filters on the five ID columns listed here, and each value equals its
' member name.
Option Explicit On

Namespace DAL.Silos.SalesOrderLine_PendingList
Public Module Fields
    Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
    Public DISPATCHLOCATIONNAME As String = "DISPATCHLOCATIONNAME"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public SALEBYUSERDISPLAYNAME As String = "SALEBYUSERDISPLAYNAME"
    Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
    Public SALEBYUID As String = "SALEBYUID"
    Public SALELOCATIONID As String = "SALELOCATIONID"

End Module
End Namespace
