' Names the columns of an analysis list row as String fields whose text equals their names.
Namespace DAL.Silos.PurchaseOrderLine_AnalysisList
Public Module Fields
    public BATCHPRICE as String = "BATCHPRICE"
    public BATCHQTY as String = "BATCHQTY"
    public BATCHSIZE as String = "BATCHSIZE"
    public LINEPRICE as String = "LINEPRICE"
    public ORDERDATETIME as String = "ORDERDATETIME"
    public PRODUCTFULLNAME as String = "PRODUCTFULLNAME"
    public PURCHASEORDERLINEID as String = "PURCHASEORDERLINEID"
    ''' <summary>
    ''' ApplyLinq reads PURCHASEORDERNO, PRODUCTID, ORDERSTATUSID and PRODUCERID as nullable
    ''' integers to filter cached rows. These strings must therefore match columns the procedure
    ''' returns, or filtering fails with the wrapped Linq exception.
    ''' </summary>
    public PURCHASEORDERNO as String = "PURCHASEORDERNO"
    public STOCKTYPENAME as String = "STOCKTYPENAME"
    public SUPPLIERNAME as String = "SUPPLIERNAME"
    public TRAFFICLIGHTID as String = "TRAFFICLIGHTID"
    public DELIVERYLOCATIONNAME as String = "DELIVERYLOCATIONNAME"
    public EXTRAQTY as String = "EXTRAQTY"
    public SUPPLIERQUOTENAME as String = "SUPPLIERQUOTENAME"
    public ORDERSTATUSNAME as String = "ORDERSTATUSNAME"
    public CURRENCYCODE as String = "CURRENCYCODE"
    public PRODUCTID as String = "PRODUCTID"
    public PURCHASEORDERID as String = "PURCHASEORDERID"
    public SUPPLIERID as String = "SUPPLIERID"
    public PURCHASEORDERLINENOTEXT as String = "PURCHASEORDERLINENOTEXT"
    public ORDERSTATUSID as String = "ORDERSTATUSID"
    public PRODUCERID as String = "PRODUCERID"
End Module
End Namespace
