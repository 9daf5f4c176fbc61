Namespace DAL.Silos.PurchaseOrder

  ''' <summary>
  ''' All the constants representing the fields in the Silo.
  ''' This is code generated. Do not modify.
  ''' </summary>
  Public Module Fields

    ''' <summary>AdminNote</summary>
    Public ADMINNOTE As String = "ADMINNOTE"
    ''' <summary>CountDeliveryOrderLine</summary>
    Public COUNTDELIVERYORDERLINE As String = "COUNTDELIVERYORDERLINE"
    ''' <summary>CreditExcVAT</summary>
    Public CREDITEXCVAT As String = "CREDITEXCVAT"
    ''' <summary>CurrencyCode</summary>
    Public CURRENCYCODE As String = "CURRENCYCODE"
    ''' <summary>CurrencyID</summary>
    Public CURRENCYID As String = "CURRENCYID"
    ''' <summary>DeliveryExcVAT</summary>
    Public DELIVERYEXCVAT As String = "DELIVERYEXCVAT"
    ''' <summary>DeliveryLocationID</summary>
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    ''' <summary>DeliveryLocationName</summary>
    Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
    ''' <summary>DutyOnlyPurchaseOrderID</summary>
    Public DUTYONLYPURCHASEORDERID As String = "DUTYONLYPURCHASEORDERID"
    ''' <summary>DutyOnlySupplierID</summary>
    Public DUTYONLYSUPPLIERID As String = "DUTYONLYSUPPLIERID"
    ''' <summary>ExchangeRate</summary>
    Public EXCHANGERATE As String = "EXCHANGERATE"
    ''' <summary>GoodsExcVAT</summary>
    Public GOODSEXCVAT As String = "GOODSEXCVAT"
    ''' <summary>HasLineItems</summary>
    Public HASLINEITEMS As String = "HASLINEITEMS"
    ''' <summary>InBondDelivery</summary>
    Public INBONDDELIVERY As String = "INBONDDELIVERY"
    ''' <summary>IsCancelled</summary>
    Public ISCANCELLED As String = "ISCANCELLED"
    ''' <summary>IsConfirmed</summary>
    Public ISCONFIRMED As String = "ISCONFIRMED"
    ''' <summary>IsDelivered</summary>
    Public ISDELIVERED As String = "ISDELIVERED"
    ''' <summary>IsDraft</summary>
    Public ISDRAFT As String = "ISDRAFT"
    ''' <summary>IsNotPending</summary>
    Public ISNOTPENDING As String = "ISNOTPENDING"
    ''' <summary>IsPending</summary>
    Public ISPENDING As String = "ISPENDING"
    ''' <summary>LastDeliveryDateTime</summary>
    Public LASTDELIVERYDATETIME As String = "LASTDELIVERYDATETIME"
    ''' <summary>OrderDateTime</summary>
    Public ORDERDATETIME As String = "ORDERDATETIME"
    ''' <summary>OrderStatusID</summary>
    Public ORDERSTATUSID As String = "ORDERSTATUSID"
    ''' <summary>OrderStatusName</summary>
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    ''' <summary>PurchaseByUID</summary>
    Public PURCHASEBYUID As String = "PURCHASEBYUID"
    ''' <summary>PurchaseOrderCreditLineCount</summary>
    Public PURCHASEORDERCREDITLINECOUNT As String = "PURCHASEORDERCREDITLINECOUNT"
    ''' <summary>PurchaseOrderDeliveryAddressText</summary>
    Public PURCHASEORDERDELIVERYADDRESSTEXT As String = "PURCHASEORDERDELIVERYADDRESSTEXT"
    ''' <summary>PurchaseOrderID</summary>
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    ''' <summary>PurchaseOrderLineCount</summary>
    Public PURCHASEORDERLINECOUNT As String = "PURCHASEORDERLINECOUNT"
    ''' <summary>PurchaseOrderNo</summary>
    Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
    ''' <summary>PurchaseOrderNoText</summary>
    Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
    ''' <summary>PurchaseOrderToAddressText</summary>
    Public PURCHASEORDERTOADDRESSTEXT As String = "PURCHASEORDERTOADDRESSTEXT"
    ''' <summary>REDSExcVAT</summary>
    Public REDSEXCVAT As String = "REDSEXCVAT"
    ''' <summary>ScheduledDeliveryDate</summary>
    Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
    ''' <summary>SentDateTime</summary>
    Public SENTDATETIME As String = "SENTDATETIME"
    ''' <summary>StockTypeID</summary>
    Public STOCKTYPEID As String = "STOCKTYPEID"
    ''' <summary>StockTypeName</summary>
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    ''' <summary>SubTitleText</summary>
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    ''' <summary>SupplierContactEMail</summary>
    Public SUPPLIERCONTACTEMAIL As String = "SUPPLIERCONTACTEMAIL"
    ''' <summary>SupplierID</summary>
    Public SUPPLIERID As String = "SUPPLIERID"
    ''' <summary>SupplierInvoiceReconciliationCount</summary>
    Public SUPPLIERINVOICERECONCILIATIONCOUNT As String = "SUPPLIERINVOICERECONCILIATIONCOUNT"
    ''' <summary>SupplierName</summary>
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    ''' <summary>SupplierNote</summary>
    Public SUPPLIERNOTE As String = "SUPPLIERNOTE"
    ''' <summary>TotalCaseEquivalents</summary>
    Public TOTALCASEEQUIVALENTS As String = "TOTALCASEEQUIVALENTS"
    ''' <summary>TotalCases</summary>
    Public TOTALCASES As String = "TOTALCASES"
    ''' <summary>TotalDeliveryOrderLine</summary>
    Public TOTALDELIVERYORDERLINE As String = "TOTALDELIVERYORDERLINE"
    ''' <summary>TotalExcVAT</summary>
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    ''' <summary>TotalIncCreditExcVAT</summary>
    Public TOTALINCCREDITEXCVAT As String = "TOTALINCCREDITEXCVAT"
    ''' <summary>TotalVolume</summary>
    Public TOTALVOLUME As String = "TOTALVOLUME"
    ''' <summary>TotalWeight</summary>
    Public TOTALWEIGHT As String = "TOTALWEIGHT"
    ''' <summary>TrafficLightID</summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    ''' <summary>RelatedSalesOrderNo</summary>
    Public RELATEDSALESORDERNO As String = "RELATEDSALESORDERNO"
    ''' <summary>RelatedSalesOrderID</summary>
    Public RELATEDSALESORDERID As String = "RELATEDSALESORDERID"
    ''' <summary>DutyOnlyPurchaseOrderNo</summary>
    Public DUTYONLYPURCHASEORDERNO As String = "DUTYONLYPURCHASEORDERNO"
    ''' <summary>ConfirmedDateTime</summary>
    Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
    ''' <summary>PurchaseByUserDisplayName</summary>
    Public PURCHASEBYUSERDISPLAYNAME As String = "PURCHASEBYUSERDISPLAYNAME"
    ''' <summary>PurchaseByUserInitials</summary>
    Public PURCHASEBYUSERINITIALS As String = "PURCHASEBYUSERINITIALS"
    ''' <summary>HasRelatedBondedPickList</summary>
    Public HASRELATEDBONDEDPICKLIST As String = "HASRELATEDBONDEDPICKLIST"
    ''' <summary>RelatedPickListID</summary>
    Public RELATEDPICKLISTID As String = "RELATEDPICKLISTID"
    ''' <summary>RelatedBondedPickListRef</summary>
    Public RELATEDBONDEDPICKLISTREF As String = "RELATEDBONDEDPICKLISTREF"

  End Module

End Namespace
