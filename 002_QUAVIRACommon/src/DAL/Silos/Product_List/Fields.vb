' Holds the names of the product-list fields as shared strings, each string equal to its own
' identifier, so other code can refer to a field by member rather than by typing the name. The
' members are grouped only by blank lines, and no code in this module reads them.
Namespace DAL.Silos.Product_List
    ''' <summary>
    ''' Members are Public fields, not Const, so any code can reassign one at run time and every
    ''' reader then sees the new value; they also cannot be used where a constant expression is
    ''' required, such as attribute arguments.
    ''' </summary>
    Public Module Fields
        Public COLOURID As String = "COLOURID"
        Public COLOURNAME As String = "COLOURNAME"
        Public EXCISECODE As String = "EXCISECODE"
        Public EXCISECODEID As String = "EXCISECODEID"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
        Public ISFINEWINE As String = "ISFINEWINE"
        Public ISNOTSELECTION As String = "ISNOTSELECTION"
        Public ISORGANIC As String = "ISORGANIC"
        Public ISSELECTION As String = "ISSELECTION"
        Public ISSPARKLING As String = "ISSPARKLING"
        Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
        Public PRODUCERID As String = "PRODUCERID"
        Public PRODUCERNAME As String = "PRODUCERNAME"
        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
        Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTNAME As String = "PRODUCTNAME"
        Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
        Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
        Public PRODUCTSUBCATEGORYNAME As String = "PRODUCTSUBCATEGORYNAME"
        Public PRODUCTTAGID As String = "PRODUCTTAGID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
        Public PRODUCTVARIETYID As String = "PRODUCTVARIETYID"
        Public REGIONNAME As String = "REGIONNAME"
        Public RETAILPRICE As String = "RETAILPRICE"
        Public SEARCHREGIONID As String = "SEARCHREGIONID"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public VINTAGE As String = "VINTAGE"

        ''' <summary>
        ''' Further flags in the same name-equals-value pattern; adding a field means adding a
        ''' member here whose string matches its identifier.
        ''' </summary>
        Public ISAGENCY As String = "ISAGENCY"
        Public ISPENDING As String = "ISPENDING"
        Public ISVEGAN As String = "ISVEGAN"
        Public ISVEGETARIAN As String = "ISVEGETARIAN"
        Public ISVINDIES As String = "ISVINDIES"
        Public ISWEBALWAYS As String = "ISWEBALWAYS"
        Public ISWEBIFSTOCK As String = "ISWEBIFSTOCK"

        ''' <summary>
        ''' Combined flag names are kept as separate entries alongside the single ISAGENCY and
        ''' ISVINDIES names above.
        ''' </summary>
        Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
        Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"
        Public ISWEBBONDED As String = "ISWEBBONDED"
        Public ISWEBDUTYPAID As String = "ISWEBDUTYPAID"

        Public ISUSERPRODUCT As String = "ISUSERPRODUCT"
        ''' <summary>
        ''' Minimum and maximum strength sit beside the single PRODUCTSTRENGTH name.
        ''' </summary>
        Public MAXPRODUCTSTRENGTH As String = "MAXPRODUCTSTRENGTH"
        Public MINPRODUCTSTRENGTH As String = "MINPRODUCTSTRENGTH"
        Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
    End Module
End Namespace
