' Names the columns and filters of the sales-analysis sales-order-line data as string fields, so
' callers can refer to them by member instead of typing the text. Each field holds exactly its own
' name, in upper case. The list covers line values (prices, costs, margins, quantities),
' descriptive names and IDs, Is-prefixed flags, and filter-only entries such as the
' FILTER-prefixed IDs and the MAX/MIN strength bounds. Several of these words, for example
' ISAGENCYORVINDIES and MAXPRODUCTSTRENGTH, also appear in mixed case as Get parameters of the
' email-address API.
Namespace DAL.Silos.SalesOrderLine_SalesAnalysis
''' <summary>
''' Members of a VB Module are implicitly Shared, so these are read as Fields.X with no instance.
''' They are variables, not Const, so an assignment anywhere would change the value seen by every
''' caller.
''' </summary>
Public Module Fields
  Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
  Public CLIENTTYPEID As String = "CLIENTTYPEID"
  Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
  Public COLOURID As String = "COLOURID"
  Public COLOURNAME As String = "COLOURNAME"
  Public DISCPERCENT As String = "DISCPERCENT"
  Public ID As String = "ID"
  Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
  Public ISBONDED As String = "ISBONDED"
  Public ISBROKING As String = "ISBROKING"
  Public ISCREDIT As String = "ISCREDIT"
  Public ISDUTYPAID As String = "ISDUTYPAID"
  Public ISFINEWINE As String = "ISFINEWINE"
  Public ISORGANIC As String = "ISORGANIC"
  Public ISSPARKLING As String = "ISSPARKLING"
  Public ISVOUCHER As String = "ISVOUCHER"
  Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
  Public ITEMPRICEEXCVAT As String = "ITEMPRICEEXCVAT"
  Public ITEMQTY As String = "ITEMQTY"
  Public LINECOSTPRICE As String = "LINECOSTPRICE"
  Public LINEMARGIN As String = "LINEMARGIN"
  Public LINEMARGINPERCENT As String = "LINEMARGINPERCENT"
  Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
  Public LINEPRICEINCVAT As String = "LINEPRICEINCVAT"
  Public ORDERDATETIME As String = "ORDERDATETIME"
  Public PAYMENTMETHODID As String = "PAYMENTMETHODID"
  Public PRODUCERID As String = "PRODUCERID"
  Public PRODUCERNAME As String = "PRODUCERNAME"
  Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
  Public PRODUCTCATEGORYNAME As String = "PRODUCTCATEGORYNAME"
  Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
  Public PRODUCTID As String = "PRODUCTID"
  Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
  Public PRODUCTSUBCATEGORYNAME As String = "PRODUCTSUBCATEGORYNAME"
  Public PRODUCTTAGID As String = "PRODUCTTAGID"
  Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
  Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
  Public REGIONID As String = "REGIONID"
  Public SALEBYUID As String = "SALEBYUID"
  Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
  Public SALESORDERCREDITLINEID As String = "SALESORDERCREDITLINEID"
  Public SALESORDERID As String = "SALESORDERID"
  Public SALESORDERLINEID As String = "SALESORDERLINEID"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SELLINGCLIENTNAME As String = "SELLINGCLIENTNAME"
  Public STOCKTYPEID As String = "STOCKTYPEID"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public SUPPLIERID As String = "SUPPLIERID"
  Public VARIETYID As String = "VARIETYID"
  ''' <summary>
  ''' FILTER-prefixed names stand for filter settings, next to the plain values such as
  ''' SALELOCATIONNAME.
  ''' </summary>
  Public FILTERORDERSTATUSID As String = "FILTERORDERSTATUSID"
  Public FILTERSALELOCATIONID As String = "FILTERSALELOCATIONID"
  Public ISAGENCY As String = "ISAGENCY"
  Public ISVEGAN As String = "ISVEGAN"
  Public ISVEGETARIAN As String = "ISVEGETARIAN"
  Public ISVINDIES As String = "ISVINDIES"
  ''' <summary>
  ''' ISAGENCYORVINDIES and ISNOTAGENCYANDNOTVINDIES are separate entries from ISAGENCY and
  ''' ISVINDIES, and Get takes each as its own Boolean.
  ''' </summary>
  Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
  Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"
  Public DELIVERYPOSTCODE As String = "DELIVERYPOSTCODE"
  Public INVOICEPOSTCODE As String = "INVOICEPOSTCODE"
  Public ISDELIVERY As String = "ISDELIVERY"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public LINETYPENAME As String = "LINETYPENAME"
	Public ISNOTDELIVERY As String = "ISNOTDELIVERY"
  Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
  Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
	Public SALEBYUSERDISPLAYNAME As String = "SALEBYUSERDISPLAYNAME"
	Public ORDERCONTACTEMAIL As String = "ORDERCONTACTEMAIL"
	Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
	''' <summary>
	''' MAX and MIN strength sit beside the single PRODUCTSTRENGTH value, and Get takes them as
	''' nullable Decimals.
	''' </summary>
	Public MAXPRODUCTSTRENGTH As String = "MAXPRODUCTSTRENGTH"
	Public MINPRODUCTSTRENGTH As String = "MINPRODUCTSTRENGTH"
	Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
	Public DISPATCHLOCATIONNAME As String = "DISPATCHLOCATIONNAME"
	Public ISTILBURYDISPATCH As String = "ISTILBURYDISPATCH"
	Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
End Module
End Namespace
