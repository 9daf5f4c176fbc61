' Column names of the ClientPriceGroupPrice result table, used as keys for DataRow fields. Each
' value must match the column name the stored procedure returns.
Namespace DAL.Silos.ClientPriceGroupPrice
Public Module Fields
    ''' <summary>
    ''' ApplyLinq filters rows on this column and on PRODUCTID and PRODUCTTYPEID.
    ''' </summary>
    Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
    Public CLIENTPRICEGROUPNAME As String = "CLIENTPRICEGROUPNAME"
    Public CLIENTPRICEGROUPPRICEID As String = "CLIENTPRICEGROUPPRICEID"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public MARGIN As String = "MARGIN"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
    Public MAXPRODUCTSTRENGTH As String = "MAXPRODUCTSTRENGTH"
    Public MINPRODUCTSTRENGTH As String = "MINPRODUCTSTRENGTH"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
End Module
End Namespace
