' Names the columns of the aged stock report result table, so code that reads its rows uses these
' strings rather than literal column names.
Namespace DAL.Silos.Product_AgedStockReport


Public Module Fields


#Region " Data Fields "


    Public AGE120DAYS As String = "AGE120DAYS"


    Public AGE30DAYS As String = "AGE30DAYS"


    Public AGE365DAYS As String = "AGE365DAYS"


    Public AGE60DAYS As String = "AGE60DAYS"


    Public AGE90DAYS As String = "AGE90DAYS"


    Public AGEOLDERDAYS As String = "AGEOLDERDAYS"


    ''' <summary>
    ''' ApplyLinq in CacheItem reads these flag columns with Field(Of Boolean), so a column must
    ''' hold non-null Boolean values whenever its filter is on.
    ''' </summary>
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"


    Public ISFINEWINE As String = "ISFINEWINE"


    Public ISORGANIC As String = "ISORGANIC"


    Public ISSPARKLING As String = "ISSPARKLING"


    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"


    ''' <summary>
    ''' Read with Field(Of Integer?) when the matching ID filter is set.
    ''' </summary>
    Public PRODUCERID As String = "PRODUCERID"


    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"


    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"


    Public PRODUCTID As String = "PRODUCTID"


    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"


    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"


    Public STOCKQTY As String = "STOCKQTY"


    Public TOTALVALUE As String = "TOTALVALUE"


    Public ISVEGAN As String = "ISVEGAN"


    Public ISVEGETARIAN As String = "ISVEGETARIAN"


    Public ISACTIVE As String = "ISACTIVE"


#End Region

End Module


End Namespace
