' Empties the cached item lists of many DataLayer silos in a single pass, so that later reads
' fetch fresh data instead of earlier cached results. The routine is Shared, takes no arguments
' and keeps no state of its own; it acts only on the CacheItemList of each silo reached through
' RENNONOR.DataLayer. Each Clear call stands alone, so the order of the lines does not matter. Any
' silo missing from this list keeps serving its cached items until some other code clears it.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_CancelConfirmedSalesOrder
Public Class CacheExpiry
	''' <summary>
	''' Callers invoke this after a process runs, whether or not it succeeded, so the clears must
	''' not depend on the result.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()

		' Single-item caches and their list caches are cleared together, so a record and the
		' listings that include it cannot disagree afterwards.
		RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		' All bonded stock views, both detail and summary, are dropped because their totals can
		' change together.
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		' Client records, searches and simple lists are cleared as a group, so any cached form of
		' client data is refetched.
		RENNONOR.DataLayer.Client.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		' Receipt and statement caches go together because statement balances draw on receipts.
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
		RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
		' Movement reports are cleared alongside stock caches so that reports reflect the same
		' state.
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
		' Every purchase order and purchase order line view is emptied, including search and
		' analysis lists.
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
		' Sales order headers, editors, reports and lists are all dropped so no stale order state
		' remains cached.
		RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		' Sales order line caches, including pick, dispatch and analysis lists, are cleared
		' separately from the header caches above.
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
		' Stocktake and supplier invoice caches are also cleared here.
		RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
		RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
		RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
		' Voucher number caches are cleared in every form: single, list and search.
		RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
		' Export and import log caches are emptied too, so the next read goes back to the
		' database.
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

	End Sub
End Class
End Namespace
