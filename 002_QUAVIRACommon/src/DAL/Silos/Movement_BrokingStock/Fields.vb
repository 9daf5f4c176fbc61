' Names the columns of the Movement_BrokingStock result set as module-level strings.
' CacheItem.ApplyLinq filters on CLIENTID, LOCATIONID and PRODUCTID through these names, so each
' must match the column the procedure returns, and because they are assignable fields, changing
' one changes filtering everywhere.
Namespace DAL.Silos.Movement_BrokingStock
Public Module Fields

    Public BROKINGSELLINGPRICEEXCVAT As String = "BROKINGSELLINGPRICEEXCVAT"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public MINCURRENTSTOCKID As String = "MINCURRENTSTOCKID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public STOCKQTY As String = "STOCKQTY"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public TOTALBROKINGCLIENTVALUE As String = "TOTALBROKINGCLIENTVALUE"
    Public TOTALCOMMISSIONVALUE As String = "TOTALCOMMISSIONVALUE"
    Public TOTALSELLINGVALUE As String = "TOTALSELLINGVALUE"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"

End Module
End Namespace
