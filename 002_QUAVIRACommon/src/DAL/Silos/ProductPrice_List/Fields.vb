Namespace DAL.Silos.ProductPrice_List
''' <summary>
''' Column names as the stored procedures return them, used to read rows by name. These are public
''' fields, not constants, so assigning one at run time changes the name every caller looks up.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each string repeats its field's own name letter for letter, so the field name alone shows
    ''' which column a lookup reads.
    ''' </summary>
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISAGENCY As String = "ISAGENCY"
    ''' <summary>
    ''' ISAGENCYORVINDIES and, further down, ISNOTAGENCYANDNOTVINDIES are names in their own right,
    ''' separate from ISAGENCY and ISVINDIES; nothing in this module combines those two flags.
    ''' </summary>
    Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ISVINDIES As String = "ISVINDIES"
    ''' <summary>
    ''' ITEMCOSTPRICE, ITEMPRICE, MARGIN and the VAT price names are only column names here; no
    ''' price, margin or VAT figure is worked out in this module.
    ''' </summary>
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public MARGIN As String = "MARGIN"
    Public PRICEEXCVAT As String = "PRICEEXCVAT"
    Public PRICEINCVAT As String = "PRICEINCVAT"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTPRICEID As String = "PRODUCTPRICEID"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public RRP As String = "RRP"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public VAT As String = "VAT"
    ''' <summary>
    ''' FILTERSUPPLIERID and the strength bounds below follow the same pattern, with each name equal
    ''' to its value.
    ''' </summary>
    Public FILTERSUPPLIERID As String = "FILTERSUPPLIERID"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    Public MAXPRODUCTSTRENGTH As String = "MAXPRODUCTSTRENGTH"
    Public MINPRODUCTSTRENGTH As String = "MINPRODUCTSTRENGTH"

End Module
End Namespace
