' Collects the column names of a purchase order line row as module-level String fields, each
' holding text identical to its own name.
Namespace DAL.Silos.PurchaseOrderLine
''' <summary>
''' As a Module, its members are shared and reachable by unqualified name wherever the namespace is
''' imported, so another imported module declaring the same name makes unqualified use ambiguous.
''' </summary>
Public Module Fields
''' <summary>
''' Each value is a plain field rather than a Const and is read at run time: renaming the field
''' changes only callers, while changing its string changes the column it looks up.
''' </summary>
public BATCHPRICE As String = "BATCHPRICE"
public BATCHQTY As String = "BATCHQTY"
public BATCHSIZE As String = "BATCHSIZE"
public BONDEDSTOCKSUBTITLETEXT As String = "BONDEDSTOCKSUBTITLETEXT"
public CURRENCYCODE As String = "CURRENCYCODE"
public DEFAULTDELIVERYSTOCKLOCATIONID As String = "DEFAULTDELIVERYSTOCKLOCATIONID"
public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
public DELIVERYQTY As String = "DELIVERYQTY"
public DELIVERYROTATIONNO As String = "DELIVERYROTATIONNO"
public EXTRAQTY As String = "EXTRAQTY"
public INBONDDELIVERY As String = "INBONDDELIVERY"
public ISCANCELLED As String = "ISCANCELLED"
public ISCONFIRMED As String = "ISCONFIRMED"
public ISDELIVERED As String = "ISDELIVERED"
public ISPENDING As String = "ISPENDING"
public ITEMPRICE As String = "ITEMPRICE"
public ITEMQTY As String = "ITEMQTY"
public LINEPRICE As String = "LINEPRICE"
public NOTES As String = "NOTES"
public ORDERDATETIME As String = "ORDERDATETIME"
public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
public OUTSTANDINGQTY As String = "OUTSTANDINGQTY"
public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
public PRODUCTID As String = "PRODUCTID"
public PURCHASEORDERID As String = "PURCHASEORDERID"
public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
public PURCHASEORDERNO As String = "PURCHASEORDERNO"
public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
public STOCKTYPEID As String = "STOCKTYPEID"
public STOCKTYPENAME As String = "STOCKTYPENAME"
public SUBTITLETEXT As String = "SUBTITLETEXT"
public SUPPLIERID As String = "SUPPLIERID"
public SUPPLIERNAME As String = "SUPPLIERNAME"
public SUPPLIERQUOTEID As String = "SUPPLIERQUOTEID"
''' <summary>
''' ISDUTYPAID and the STOCKTARGET names sit after the alphabetical run above them; their order here
''' has no effect on lookup.
''' </summary>
public ISDUTYPAID As String = "ISDUTYPAID"
public STOCKTARGETID As String = "STOCKTARGETID"
public STOCKTARGETMAXQTY As String = "STOCKTARGETMAXQTY"
public STOCKTARGETMINQTY As String = "STOCKTARGETMINQTY"
public STOCKTARGETROWVERSIONID As String = "STOCKTARGETROWVERSIONID"
End Module
End Namespace
