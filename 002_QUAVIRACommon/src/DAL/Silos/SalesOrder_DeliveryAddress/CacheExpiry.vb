' Empties, in one shared call, the CacheItemList of 82 members reached through
' QUAVIRA.Common.Helpers.RENNONOR.DataLayer, spanning address, bonded stock, client, movement,
' purchase order, sales order, supplier, voucher and WooCommerce data. ExpireSaveRelatedCache
' holds no state and takes no record ID, so each list loses every entry it holds, not only entries
' for one record. The calls run one after another in written order, without error handling or
' locking. An exception part way through therefore leaves the later lists as they were.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_DeliveryAddress

Public Class CacheExpiry
	''' <summary>
	''' Shared and parameterless, so any caller can run it without an instance; only the members
	''' named below are emptied, so a new cached member must be added here to be cleared.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' DataLayer is read afresh on each line, so every Clear acts on whichever DataLayer
		' instance RENNONOR exposes at that moment.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
		' Delivery and invoice address lists are emptied alongside the general Address and
		' Address_List caches, so no address list keeps entries from before this call.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
		' Bonded pick list and bonded stock lists follow; the detail, summary and _Search variants
		' are separate lists, and clearing one does nothing to the others.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		' Broking stock lists, including the combined list, each have their own CacheItemList and
		' so need their own Clear.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		' Client detail, list, search and simple-list caches are separate lists, so each needs its
		' own Clear before none of them holds old entries.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
		' Receipt, balance, reconciliation and statement lists are cleared here too, so none of
		' them keeps entries from before this call.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		' CommType lists for invoice summaries and for purchase orders are emptied whole,
		' whichever entries they held.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		' Movement lists, including the discontinuation stock and report variants, are emptied in
		' the same pass.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		' Eight purchase order lists are cleared, covering detail, list, search, recipient,
		' check-in, GRNI analysis, stock return and unallocated data.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		' The sales order block is the largest: nine SalesOrder lists, then two credit line lists,
		' then the line lists.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		' Twelve SalesOrderLine lists, from grid and pick lists to sales analysis and search, are
		' each emptied in full.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
		' Supplier, supplier list and supplier invoice balance caches are emptied together.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		' Voucher number detail, list and search caches are cleared as three separate lists.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
		' WooCommerce export and import log lists come last, so they are the first to stay
		' uncleared if any earlier Clear throws.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
	End Sub

End Class
End Namespace
