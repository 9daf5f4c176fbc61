' Empties a fixed set of shared caches on RENNONOR.DataLayer types so that later reads load fresh
' data instead of cached entries. The two methods take no arguments, return nothing and keep no
' state of their own; everything they touch is a static CacheItemList on each data-layer type,
' plus one flag on RENNONOR. ExpireDeleteRelatedCache clears the same lists in the same order as
' the first part of ExpireSaveRelatedCache. The save path also clears the WooCommerceImport caches
' and sets RENNONOR.IsRefreshMenuCount to True. Callers pick the method that matches the operation
' they just finished.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Address
''' <summary>
''' Holds only shared methods and no fields, so callers reach it through the class name, and calls
''' from anywhere empty the same shared lists.
''' </summary>
Public Class CacheExpiry

	'add incrementally as needed
	Public Shared Sub ExpireSaveRelatedCache()
		' Clears each listed cache in turn, with no condition and no error handling. If one Clear
		' call throws, every list after it keeps its entries and the flag further down may stay
		' unset. A data-layer cache that is not named here keeps its entries after a save, so a
		' new cached type that depends on saved data must be added here to be refreshed.
		RENNONOR.DataLayer.Address.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
		' Bonded pick-list and bonded stock caches are emptied alongside the address caches, so
		' views built on them reload too.
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		' The client caches cover single records, lists, search results, statements, receipts and
		' invoice summaries, so each cached shape is emptied, not just the base record.
		RENNONOR.DataLayer.Client.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		' Movement caches sit between the commission-type and product caches, and the delete path
		' uses the same order.
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		' Purchase order caches for single records, lists, searches, check-in, analysis, returns
		' and unallocated views are all emptied here.
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		' Sales order and sales order line caches are the largest group; editor, report, dispatch,
		' pick and analysis views each have their own list to clear.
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
		' Supplier and supplier invoice balance caches end the part this method shares with
		' ExpireDeleteRelatedCache.
		RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
		RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		' Only the save path clears these WooCommerceImport caches; a delete leaves them filled.
		RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceImport_LogCount.CacheItemList.Clear()
		' Raises the menu-count flag after the log and log-count caches are cleared and before the
		' two remaining log lists. Nothing in this class resets it, so it stays True until other
		' code clears it.
		RENNONOR.IsRefreshMenuCount = True
		' The log list and retry list are cleared last, after the flag has been set.
		RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
	End Sub

	''' <summary>
	''' Runs the same clears as ExpireSaveRelatedCache up to and including SupplierInvoice_Balance,
	''' in the same order. It does not clear the WooCommerceImport caches and does not touch
	''' RENNONOR.IsRefreshMenuCount, so after a delete the menu-count flag keeps whatever value it
	''' had.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		' Each Clear runs in sequence with no error handling, so a failure partway through leaves
		' the later caches filled.
		RENNONOR.DataLayer.Address.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
		RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		RENNONOR.DataLayer.Client.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		' The sales order caches are cleared here just as on save, so sales order views reload
		' after a delete as well.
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
		' A cache added to the shared part of the save path must also be added here if deletes
		' should empty it; the two lists are kept separately.
		RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
		RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
		' This is the last clear in the delete path, so nothing here sets a refresh flag.
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
	End Sub

End Class
End Namespace
