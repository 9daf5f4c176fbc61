Namespace DAL.Silos.SalesOrderLine_ShortQty
Public Module Fields
    ''' <summary>
    ''' These are Public fields, not constants, so any code can reassign one and change which column
    ''' is read.
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public ORDERDATETIME As String = "ORDERDATETIME" 
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public REQUESTEDQTY As String = "REQUESTEDQTY"
    Public SALESORDERLINEID As String = "SALESORDERLINEID" 
    Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
    Public SHORTQTY As String = "SHORTQTY"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    'Additional fields used for LINQ filtering

    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    ''' <summary>
    ''' ApplyLinq filters on ACCOUNTMANAGERUID, CLIENTID, PRODUCTID, STOCKTYPEID, PRODUCERID,
    ''' PRODUCTCATEGORYID and PRODUCTTYPEID, comparing each as a nullable Integer.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public PRODUCTID As String = "PRODUCTID"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"

    Public SALESORDERID As String = "SALESORDERID"


    Public FILTERORDERSTATUSID As String = "FILTERORDERSTATUSID"
    Public COMPOSITEDISPATCHDATE As String = "COMPOSITEDISPATCHDATE"
    Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
    Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public SUPPLIERID As String = "SUPPLIERID"

End Module
End Namespace
