' Holds the column names used for client price list data as public string fields, and each field's
' value is the same as its own name. Other code can refer to a column through a field rather than
' a repeated literal, so a misspelt name fails at compile time.
Namespace DAL.Silos.ClientPrice_List
Public Module Fields
    ''' <summary>
    ''' These are Public variables, not Const, so their values are read at run time and can be
    ''' reassigned by any code in the assembly.
    ''' </summary>
    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTMARGIN As String = "CLIENTMARGIN"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPRICEID As String = "CLIENTPRICEID"
    Public CLIENTPRICETYPEID As String = "CLIENTPRICETYPEID"
    Public CLIENTPRICETYPENAME As String = "CLIENTPRICETYPENAME"
    Public CLIENTRESALEPRICE As String = "CLIENTRESALEPRICE"
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
    Public ISFINEWINE As String = "ISFINEWINE"
    Public ISORGANIC As String = "ISORGANIC"
    Public ISSPARKLING As String = "ISSPARKLING"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public MARGIN As String = "MARGIN"
    Public PRICEEXCVAT As String = "PRICEEXCVAT"
    Public PRICEINCVAT As String = "PRICEINCVAT"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public REFNO As String = "REFNO"
    Public RRP As String = "RRP"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ISAGENCY As String = "ISAGENCY"
    Public ISVEGAN As String = "ISVEGAN"
    Public ISVEGETARIAN As String = "ISVEGETARIAN"
    Public ISVINDIES As String = "ISVINDIES"
    ''' <summary>
    ''' The two combined agency and Vindies names are plain column names. The module records no rule
    ''' for how their values are derived from ISAGENCY and ISVINDIES.
    ''' </summary>
    Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
    Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"
    Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
    Public ISNOTGROUPPRICE As String = "ISNOTGROUPPRICE"
    Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
    ''' <summary>
    ''' The minimum and maximum strength names sit next to PRODUCTSTRENGTH, but the module does not
    ''' define any relation between the three.
    ''' </summary>
    Public MAXPRODUCTSTRENGTH As String = "MAXPRODUCTSTRENGTH"
    Public MINPRODUCTSTRENGTH As String = "MINPRODUCTSTRENGTH"
    Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
End Module
End Namespace
