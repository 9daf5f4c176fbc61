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

   ' The group list is cleared before the group-price list. The two calls do not depend on each
   ' other, but with no error handling here, a throw from this Clear leaves the group-price list
   ' holding entries built before the save.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear( )
   ' Group prices are cleared along with the groups, because a saved group can change the prices
   ' listed under it. Call this after the save, as the summary says: if it runs before, a read
   ' between the Clear and the save could build new entries from the pre-save data.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear( )

 End Sub

 ''' <summary>
 ''' Called after a delete. A removed group can affect stock, client, order, invoice, statement,
 ''' price and web-shop lists, so every list that may depend on it is cleared, not just the two
 ''' cleared on save.
 ''' </summary>
 Public Shared Sub ExpireDeleteRelatedCache()

   ' Lists are cleared one after another with no error handling. If one Clear throws, every list
   ' after it keeps its old entries. The calls are sorted by list name, so put new lists in order
   ' to make gaps easy to spot.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear( )
   ' Each form of a base type, such as _List, _Search and _SimpleList, gets its own Clear line. A
   ' new form of any type below needs its own line too, placed by name.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear( )
   ' Purchase and sale details are cleared next to their duty-detail lists. Unless a Clear between
   ' them throws, no detail list is left stale while its duty list is emptied, or the other way
   ' round.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear( )
   ' The bonded sale summary is cleared in three forms: the summary itself, its list and its
   ' search results, each on a separate line.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear( )
   ' The broking lists follow the bonded ones in name order: stock, client price and the combined
   ' stock list.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear( )
   ' The base Client list and its four named forms (direct debit, list, search and simple list)
   ' are emptied as one block.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear( )
   ' Invoice summaries are also cleared further down, through CommType_ByClientInvoiceSummary and
   ' the two SalesOrder_ClientInvoiceSummary lists. All of these lines are needed so that no
   ' invoice-summary list keeps entries built before the delete.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear( )
   ' Client prices are cleared in both forms, single and list. Together with the two group lists
   ' that follow, this means a client price read after the delete is not served from entries built
   ' before it.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear( )
   ' The two lists cleared on save are repeated here, so a delete does not also need to call
   ' ExpireSaveRelatedCache.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear( )
   ' The sorted order resumes with ClientReceipt after the two repeated group lines. Moving lines
   ' out of order changes nothing unless a Clear throws, when it changes only which lists are left
   ' uncleared; it just makes gaps harder to spot.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear( )
   ' ClientReceipt_Balance and ClientReceipt_BalanceList are separate lists, and each needs its
   ' own line next to the receipt and reconciliation lists.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear( )
   ' The statement lists follow, including the email list and the statement's receipt and
   ' sales-order lists.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear( )
   ' The two CommType lists are named by their source, client invoice summary and purchase order.
   ' Any new CommType_By list would need its own line here.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear( )
   ' The contact and contact-log lists are cleared in their base, client-default, simple, action
   ' and list forms.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear( )
   ' The movement lists cover current, broking, retail, discontinued, location, duty-paid and
   ' total stock, plus report forms. Movement_CurrentStock_Editor and SalesOrder_Editor are the
   ' only editor lists cleared in this method.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear( )
   ' PickListItem sorts between Movement and Product. It is a different list from
   ' BondedPickListItem at the top, so both lines are needed.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear( )
   ' The product lists run from the base type through the aged-stock report, lookups by client and
   ' by sales order, flag and label lists, and the list, search and simple forms.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear( )
   ' VB matches names without regard to case, so the lower-case v still names this type. It sorts
   ' after ProductPrice_List because v follows L whatever the case.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear( )
   ' The purchase-order lists come in two groups, the order and its lines. The credit line sits
   ' between them because PurchaseOrderCreditLine sorts before PurchaseOrderLine.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear( )
   ' The delivery check-in and stock-return forms of the order lines match those cleared for
   ' PurchaseOrder above. Clearing only one of each pair would leave order and line views out of
   ' step.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear( )
   ' Sales orders are the largest block. The SalesOrder forms come first, then
   ' SalesOrderCreditLine, then SalesOrderLine, in the same name order as the purchase-order
   ' block.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear( )
   ' SalesOrderLine is cleared in thirteen forms, including pick, dispatch, pending,
   ' short-quantity, analysis and trading-comparison lists. Leaving out any one leaves that view
   ' showing entries built before the delete.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear( )
   ' The stock-take header, its items and the item totals and invalid-correction lists are all
   ' cleared, so item totals cannot outlive the items they were built from.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear( )
   ' SupplierInvoice_Balance is the only supplier invoice list cleared here. The supplier-price
   ' lists after it mirror the product-price block, with valid and invalid import forms.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear( )
   ' The voucher number lists, in base, list and search forms, are the last data lists before the
   ' web-shop pair.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear( )
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear( )
   ' Web-shop export and import-log lists are cleared as well, because product data sent to
   ' WooCommerce may carry prices from the deleted group.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear( )
   ' The import log is the final Clear. A throw from any Clear in this method reaches the caller
   ' unhandled, and the exception alone does not show which lists were already emptied.
   QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear( )

 End Sub

End Class
End Namespace
