Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientPriceGroup
''' <summary>
''' Clears cached data lists after a client price group changes, so later reads do not reuse entries
''' built before the change.
''' </summary>
Public Class CacheExpiry
 ''' <summary>
 ''' Called after a save. Only the group and group-price lists are cleared. Any other cached list
 ''' holding figures taken from the group keeps them, so a list that starts depending on saved group
 ''' data needs its own Clear here.
 ''' </summary>
 Public Shared Sub ExpireSaveRelatedCache()
  ' The With expression is evaluated once, so every .DataLayer below goes through the same RENNONOR
  ' reference for the whole sub.
  With QUAVIRA.Common.Helpers.RENNONOR

   .DataLayer.ClientPriceGroup.CacheItemList.Clear( )
   .DataLayer.ClientPriceGroupPrice.CacheItemList.Clear( )

  End With
 End Sub

 ''' <summary>
 ''' Called after a delete. A removed group can affect stock, client, order, invoice, statement,
 ''' price and web-shop lists, so every list that may depend on it is cleared, not just the two
 ''' cleared on save.
 ''' </summary>
 Public Shared Sub ExpireDeleteRelatedCache()
  With QUAVIRA.Common.Helpers.RENNONOR

   ' Lists are cleared one after another with no error handling. If one Clear throws, every list
   ' after it keeps its old entries. The calls are sorted by list name, so put new lists in order
   ' to make gaps easy to spot.
   .DataLayer.BondedPickList.CacheItemList.Clear( )
   .DataLayer.BondedPickList_List.CacheItemList.Clear( )
   .DataLayer.BondedPickListItem.CacheItemList.Clear( )
   .DataLayer.BondedPickListItem_List.CacheItemList.Clear( )
   .DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear( )
   .DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear( )
   .DataLayer.BondedStockSaleDetails.CacheItemList.Clear( )
   .DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear( )
   .DataLayer.BondedStockSaleSummary.CacheItemList.Clear( )
   .DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear( )
   .DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear( )
   .DataLayer.BondedStockSummary.CacheItemList.Clear( )
   .DataLayer.BrokingBondedStock.CacheItemList.Clear( )
   .DataLayer.BrokingClientPrice.CacheItemList.Clear( )
   .DataLayer.BrokingStock_CombinedList.CacheItemList.Clear( )
   .DataLayer.Client.CacheItemList.Clear( )
   .DataLayer.Client_DirectDebitList.CacheItemList.Clear( )
   .DataLayer.Client_List.CacheItemList.Clear( )
   .DataLayer.Client_Search.CacheItemList.Clear( )
   .DataLayer.Client_SimpleList.CacheItemList.Clear( )
   .DataLayer.ClientInvoiceSummary.CacheItemList.Clear( )
   .DataLayer.ClientPrice.CacheItemList.Clear( )
   .DataLayer.ClientPrice_List.CacheItemList.Clear( )
   ' The two lists cleared on save are repeated here, so a delete does not also need to call
   ' ExpireSaveRelatedCache.
   .DataLayer.ClientPriceGroup.CacheItemList.Clear( )
   .DataLayer.ClientPriceGroupPrice.CacheItemList.Clear( )
   .DataLayer.ClientReceipt.CacheItemList.Clear( )
   .DataLayer.ClientReceipt_Balance.CacheItemList.Clear( )
   .DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear( )
   .DataLayer.ClientReceiptReconciliation.CacheItemList.Clear( )
   .DataLayer.ClientStatement.CacheItemList.Clear( )
   .DataLayer.ClientStatement_EmailList.CacheItemList.Clear( )
   .DataLayer.ClientStatement_List.CacheItemList.Clear( )
   .DataLayer.ClientStatementReceipt.CacheItemList.Clear( )
   .DataLayer.ClientStatementSalesOrder.CacheItemList.Clear( )
   .DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear( )
   .DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear( )
   .DataLayer.Contact.CacheItemList.Clear( )
   .DataLayer.Contact_ClientDefault.CacheItemList.Clear( )
   .DataLayer.Contact_SimpleList.CacheItemList.Clear( )
   .DataLayer.ContactLog.CacheItemList.Clear( )
   .DataLayer.ContactLog_ActionList.CacheItemList.Clear( )
   .DataLayer.ContactLog_List.CacheItemList.Clear( )
   .DataLayer.Movement.CacheItemList.Clear( )
   .DataLayer.Movement_BrokingStock.CacheItemList.Clear( )
   .DataLayer.Movement_CurrentStock.CacheItemList.Clear( )
   .DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear( )
   .DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear( )
   .DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear( )
   .DataLayer.Movement_LocationStockList.CacheItemList.Clear( )
   .DataLayer.Movement_RetailStock.CacheItemList.Clear( )
   .DataLayer.Movement_TotalStockList.CacheItemList.Clear( )
   .DataLayer.Movement_WineSearcherReport.CacheItemList.Clear( )
   .DataLayer.PickListItem.CacheItemList.Clear( )
   .DataLayer.Product.CacheItemList.Clear( )
   .DataLayer.Product_AgedStockReport.CacheItemList.Clear( )
   .DataLayer.Product_ByClientID.CacheItemList.Clear( )
   .DataLayer.Product_BySalesOrder.CacheItemList.Clear( )
   .DataLayer.Product_FlagList.CacheItemList.Clear( )
   .DataLayer.Product_LabelList.CacheItemList.Clear( )
   .DataLayer.Product_List.CacheItemList.Clear( )
   .DataLayer.Product_Search.CacheItemList.Clear( )
   .DataLayer.Product_SimpleList.CacheItemList.Clear( )
   .DataLayer.ProductItemCost_List.CacheItemList.Clear( )
   .DataLayer.ProductPrice.CacheItemList.Clear( )
   .DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear( )
   .DataLayer.ProductPrice_List.CacheItemList.Clear( )
   .DataLayer.ProductPrice_validImport.CacheItemList.Clear( )
   .DataLayer.ProductSelection.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_List.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_Search.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_List.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear( )
   .DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear( )
   .DataLayer.SalesOrder.CacheItemList.Clear( )
   .DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear( )
   .DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear( )
   .DataLayer.SalesOrder_DispatchList.CacheItemList.Clear( )
   .DataLayer.SalesOrder_Editor.CacheItemList.Clear( )
   .DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear( )
   .DataLayer.SalesOrder_List.CacheItemList.Clear( )
   .DataLayer.SalesOrder_Report.CacheItemList.Clear( )
   .DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear( )
   .DataLayer.SalesOrderCreditLine.CacheItemList.Clear( )
   .DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_GridList.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_List.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_PickList.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_Search.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear( )
   .DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear( )
   .DataLayer.StockTake.CacheItemList.Clear( )
   .DataLayer.StockTake_List.CacheItemList.Clear( )
   .DataLayer.StocktakeItem.CacheItemList.Clear( )
   .DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear( )
   .DataLayer.StocktakeItem_List.CacheItemList.Clear( )
   .DataLayer.StocktakeItem_Totals.CacheItemList.Clear( )
   .DataLayer.StockTarget.CacheItemList.Clear( )
   .DataLayer.StockTarget_List.CacheItemList.Clear( )
   .DataLayer.SupplierInvoice_Balance.CacheItemList.Clear( )
   .DataLayer.SupplierPrice.CacheItemList.Clear( )
   .DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear( )
   .DataLayer.SupplierPrice_List.CacheItemList.Clear( )
   .DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear( )
   .DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear( )
   .DataLayer.VoucherNo.CacheItemList.Clear( )
   .DataLayer.VoucherNo_List.CacheItemList.Clear( )
   .DataLayer.VoucherNo_Search.CacheItemList.Clear( )
   ' Web-shop export and import-log lists are cleared as well, because product data sent to
   ' WooCommerce may carry prices from the deleted group.
   .DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear( )
   .DataLayer.WooCommerceImport_Log.CacheItemList.Clear( )

  End With
 End Sub

End Class
End Namespace
