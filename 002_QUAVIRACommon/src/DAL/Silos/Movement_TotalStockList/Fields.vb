' Names the columns of the total stock list result as public module-level strings, each holding
' its own name. Callers can then refer to a column through a symbol instead of repeating the
' literal text. The names cover stock quantities, recent sales, duty-paid targets, product
' attributes, supplier filters and producer details.
Namespace DAL.Silos.Movement_TotalStockList
Public Module Fields
#Region "Field Name Constants"
    ''' <summary>
    ''' Quantity columns: current bonded and duty-paid stock, and the duty-paid quantity required.
    ''' </summary>
    Public CURRENTBONDEDSTOCKQTY As String = "CURRENTBONDEDSTOCKQTY"
    Public CURRENTDUTYPAIDSTOCKQTY As String = "CURRENTDUTYPAIDSTOCKQTY"
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
    Public DUTYPAIDREQUIREDQTY As String = "DUTYPAIDREQUIREDQTY"
    ''' <summary>
    ''' Supplier and supplier quote columns that the list can be filtered by.
    ''' </summary>
    Public FILTERSUPPLIERID As String = "FILTERSUPPLIERID"
    Public FILTERSUPPLIERQUOTEID As String = "FILTERSUPPLIERQUOTEID"
    ''' <summary>
    ''' Yes/no attribute columns follow, up to ITEMCOSTPRICE.
    ''' </summary>
    Public HASDUTYPAIDSTOCK As String = "HASDUTYPAIDSTOCK"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISDUTYPAIDSTOCKREQUIRED As String = "ISDUTYPAIDSTOCKREQUIRED"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISRECENTLOWDUTYPAIDSTOCK As String = "ISRECENTLOWDUTYPAIDSTOCK"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public ISSTOCKITEM As String = "ISSTOCKITEM"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    ''' <summary>
    ''' Sales over the last 30 and 90 days, and the duty-paid minimum and maximum targets.
    ''' </summary>
    Public LAST30DAYSALESQTY As String = "LAST30DAYSALESQTY"
    Public LAST90DAYSALESQTY As String = "LAST90DAYSALESQTY"
    Public MAXDUTYPAIDTARGETQTY As String = "MAXDUTYPAIDTARGETQTY"
    Public MINDUTYPAIDTARGETQTY As String = "MINDUTYPAIDTARGETQTY"
    ''' <summary>
    ''' Pending duty-paid purchases and sales, which the projected duty-paid stock column sits
    ''' beside.
    ''' </summary>
    Public PENDINGDUTYPAIDPURCHASEQTY As String = "PENDINGDUTYPAIDPURCHASEQTY"
    Public PENDINGDUTYPAIDSALEQTY As String = "PENDINGDUTYPAIDSALEQTY"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTAGID As String = "PRODUCTTAGID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PROJECTEDDUTYPAIDSTOCKQTY As String = "PROJECTEDDUTYPAIDSTOCKQTY"
    Public SALESDAYS As String = "SALESDAYS"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VINTAGE As String = "VINTAGE"
    ''' <summary>
    ''' Producer and full-name columns, plus agency and Vindies flags.
    ''' </summary>
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public ISAGENCY As String = "ISAGENCY"
    Public ISVINDIES As String = "ISVINDIES"
#End Region
End Module
End Namespace
