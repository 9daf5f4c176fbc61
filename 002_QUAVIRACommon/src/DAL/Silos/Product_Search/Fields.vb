' Holds upper-case field-name strings for the Product_Search silo, each value spelled exactly like
' its member name, grouped under comments naming the web product source they come from. Because a
' Module's members are shared and reachable unqualified inside its namespace, the
' Product_SimpleList silo can define its own Fields module with overlapping names such as
' PRODUCTTYPEID, and each silo resolves Fields within its own namespace.
Namespace DAL.Silos.Product_Search
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    Public REGIONNAME As String = "REGIONNAME"
    Public VINTAGE As String = "VINTAGE"
    ' webProduct 
    Public COLOURID As String = "COLOURID"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public REGIONID As String = "REGIONID"
    Public PRODUCTTAGID As String = "PRODUCTTAGID"
    Public PRODUCTVARIETYID As String = "PRODUCTVARIETYID"
    ' webProductAttributes
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ISAGENCY As String = "ISAGENCY"
    Public ISVINDIES As String = "ISVINDIES"
    ' webProductTagList
    Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
End Module
End Namespace
