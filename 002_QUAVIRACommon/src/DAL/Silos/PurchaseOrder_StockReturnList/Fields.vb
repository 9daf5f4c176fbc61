' Holds the column names of the stock return list data as module-level strings, each equal to its
' own name, used as keys when reading DataRow fields.
Namespace DAL.Silos.PurchaseOrder_StockReturnList
Public Module Fields
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    ''' <summary>
    ''' ApplyLinq reads this column and SUPPLIERID as nullable integers when filtering.
    ''' </summary>
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
End Module
End Namespace
