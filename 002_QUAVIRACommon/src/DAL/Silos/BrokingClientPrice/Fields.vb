' Names the columns of the broking client price table as shared strings, so code reads each column
' through one spelling. CacheItem.ApplyLinq uses the flag and ID names to filter MasterData; the
' commission, price, name, full-name and stock-type entries are not read by CacheItem.
Namespace DAL.Silos.BrokingClientPrice
Public Module Fields
    Public COMMISSIONEXCVAT As String = "COMMISSIONEXCVAT"
    Public COMMISSIONINCVAT As String = "COMMISSIONINCVAT"
    Public COMMISSIONPERCENT As String = "COMMISSIONPERCENT"
    Public COMMISSIONVAT As String = "COMMISSIONVAT"
    ''' <summary>
    ''' Each filter column named here must exist in MasterData, since ApplyLinq reads row values by
    ''' these strings and an absent column throws inside its Try.
    ''' </summary>
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public ITEMPRICEEXCVAT As String = "ITEMPRICEEXCVAT"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public RETAILPRICEEXCVAT As String = "RETAILPRICEEXCVAT"
    Public SELLINGCLIENTID As String = "SELLINGCLIENTID"
    Public SELLINGCLIENTNAME As String = "SELLINGCLIENTNAME"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
End Module
End Namespace
