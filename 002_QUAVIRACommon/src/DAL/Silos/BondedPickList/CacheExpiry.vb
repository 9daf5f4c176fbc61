Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.BondedPickList
''' <summary>
''' This class is used to Expire Cache
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Empties the whole cached list of each listed type, not only the entries keyed by the saved
	''' pick list. The next read of any of these lists therefore goes back to the database,
	''' whichever pick list, order or receipt it is for.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' The pick-list and pick-list item lists come first. The rest are the related stock,
		' order, receipt and invoice lists.
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		' Nothing is returned to say which lists were emptied. There is no Try block, so if one
		' Clear call throws, the exception leaves this Sub and every list below that point keeps
		' its entries until a later expiry run reaches it.
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		' From here on the lists belong to types other than the pick list and its items. A
		' pick-list save therefore also forces fresh reads of the BondedStock and Broking lists
		' the next time they are requested.
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		' Each call reaches a different type's shared CacheItemList through the type name alone,
		' so the Sub needs no instance. Apart from a failure part way through, the order of these
		' lines does not change the end state.
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		' Both Movement variants have their own list, separate from the base Movement type's. Each
		' is cleared on its own line rather than through the base type.
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		' PurchaseOrder and its seven suffixed variants are named one by one. A new variant is not
		' expired until a line for it is added here and in ExpireDeleteRelatedCache.
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		' The SalesOrder group runs from here to SalesOrder_Report. The credit-line and order-line
		' groups follow, each again split into one list per suffixed type.
		RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		' These twelve SalesOrderLine lists make up the largest single group in the Sub. The
		' PickList variant sits among them, so order-line pick views are refreshed along with the
		' bonded pick list itself.
		RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
		' The last two lists fall outside the stock, order and receipt groups above. The order of
		' lines does not depend on them, so new types can go anywhere in the sequence.
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		' After this line, all 52 lists named in the Sub are empty, provided no earlier call
		' threw.
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
	End Sub
	''' <summary>
	''' Clears exactly the same lists as ExpireSaveRelatedCache, in the same order. The two methods
	''' share no list or helper, so a type added to or removed from one must be changed in the other
	''' by hand, or a save and a delete will leave different caches stale.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		' Like the save path, this drops every entry of each type rather than only those for the
		' deleted pick list.
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		' This Sub takes no lock of its own. Any guarding of readers that run while the lists are
		' being cleared rests with the CacheItemList members themselves.
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		' The delete path clears the same eight PurchaseOrder lists as the save path, in the same
		' positions. Keeping the two blocks line-for-line alike makes any drift between them easy
		' to spot by comparison.
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		' As on the save path, a throw from any call here stops the Sub. Every SalesOrder,
		' credit-line and order-line list after it stays filled.
		RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		' This is the last of the 52 calls, matching the final line of ExpireSaveRelatedCache. A
		' type added to either Sub should also be placed so the two lists still end alike.
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
	End Sub
End Class
End Namespace
