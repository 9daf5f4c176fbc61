' Empties the in-memory item caches of a fixed set of RENNONOR.DataLayer members in one call:
' bonded stock, client receipts and statements, movements, products by sales order, sales orders
' and their lines, credit lines, vouchers, and WooCommerce export and import data.
' ExpireProcessRelatedCache takes no input, so every call clears the whole set no matter which
' records changed. For a silo built like SalesOrderLine_DispatchList.API, an emptied list means
' its next Get finds no match and queries the database again.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_CalcTotals
Public Class CacheExpiry
	''' <summary>
	''' Each list is emptied by its own call, one after another, with no lock spanning them, so a
	''' reader running at the same time may briefly see some of these caches cleared and others
	''' still holding rows. To add a cache to the set, add one more Clear line here; a cache left
	''' out keeps serving its rows until its own expiry passes.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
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
		RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
	End Sub
End Class
End Namespace
