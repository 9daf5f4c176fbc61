' Names the columns of the stock target result set as module-level strings. ApplyLinq reads four
' of them, the default stock location, location, producer and product IDs, when filtering cached
' rows.
Namespace DAL.Silos.StockTarget_List
Public Module Fields
 Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
 Public DEFAULTSTOCKLOCATIONID As String = "DEFAULTSTOCKLOCATIONID"
 Public LOCATIONID As String = "LOCATIONID"
 Public LOCATIONNAME As String = "LOCATIONNAME"
 Public MAXQTY As String = "MAXQTY"
 Public MINQTY As String = "MINQTY"
 Public PRODUCERID As String = "PRODUCERID"
 Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
 Public PRODUCTID As String = "PRODUCTID"
 Public SALESDAYS As String = "SALESDAYS"
 Public STOCKQTY As String = "STOCKQTY"
 Public STOCKTARGETID As String = "STOCKTARGETID"
 Public SUPPLIERID As String = "SUPPLIERID"
 Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
 Public DEFAULTSTOCKLOCATIONNAME As String = "DEFAULTSTOCKLOCATIONNAME"
 Public LAST90DAYSALESQTY As String = "LAST90DAYSALESQTY"

End Module
End Namespace
