' Supplies the column names that ApplyLinq uses to read filter values from master-table rows, each
' name equal to its own identifier.
Namespace DAL.Silos.Movement_WineSearcherReport
''' <summary>
''' The members are public mutable fields rather than constants, so assigning one at runtime changes
''' the column looked up everywhere it is used.
''' </summary>
Public Module Fields

    Public BOTTLESPERCASE As String = "BOTTLESPERCASE"
    Public CASESIZE As String = "CASESIZE"
    Public COLOURNAME As String = "COLOURNAME"
    Public CONTINENT As String = "CONTINENT"
    Public COSTPRICEPERBOTTLE As String = "COSTPRICEPERBOTTLE"
    Public COSTPRICEPERCASE As String = "COSTPRICEPERCASE"
    Public COUNTRY As String = "COUNTRY"
    ''' <summary>
    ''' ApplyLinq reads these flag columns as Boolean, so each must hold a non-null Boolean in every
    ''' row whenever its filter is switched on.
    ''' </summary>
    Public HASNOSELLINGPRICE As String = "HASNOSELLINGPRICE"
    Public HASSELLINGPRICE As String = "HASSELLINGPRICE"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    ''' <summary>
    ''' ApplyLinq reads the ID columns as nullable integers (LOCATIONID, PRODUCERID,
    ''' PRODUCTCATEGORYID, PRODUCTID, PRODUCTSUBCATEGORYID, PRODUCTTYPEID, STOCKTYPEID) and compares
    ''' each with the filter property of the same name.
    ''' </summary>
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public LONGTASTINGNOTE As String = "LONGTASTINGNOTE"
    Public NOOFBOTTLES As String = "NOOFBOTTLES"
    Public NOOFCASES As String = "NOOFCASES"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public PRODUCTNO As String = "PRODUCTNO"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public REGION As String = "REGION"
    Public ROTATIONNO As String = "ROTATIONNO"
    Public RRP As String = "RRP"
    Public SELLINGPRICEPERBOTTLE As String = "SELLINGPRICEPERBOTTLE"
    Public SELLINGPRICEPERCASE As String = "SELLINGPRICEPERCASE"
    Public SHORTTASTINGNOTE As String = "SHORTTASTINGNOTE"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public STRENGTH As String = "STRENGTH"
    Public SUBREGION As String = "SUBREGION"
    Public SUBSUBREGION As String = "SUBSUBREGION"
    Public TOTALCOSTVALUE As String = "TOTALCOSTVALUE"
    Public TOTALSELLINGVALUE As String = "TOTALSELLINGVALUE"
    Public VARIETY1 As String = "VARIETY1"
    Public VARIETY2 As String = "VARIETY2"
    Public VARIETY3 As String = "VARIETY3"
    Public VARIETY4 As String = "VARIETY4"
    Public VARIETY5 As String = "VARIETY5"
    Public VINTAGE As String = "VINTAGE"
    Public VOLUME As String = "VOLUME"
    ''' <summary>
    ''' ISVEGAN and ISVEGETARIAN are flag columns as well, read as Boolean by ApplyLinq like the
    ''' ones above.
    ''' </summary>
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"

End Module
End Namespace
