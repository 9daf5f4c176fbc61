' Empties the cache lists of a fixed set of RENNONOR.DataLayer entities through one shared method.
' The entities cover bonded pick lists and stock, broking stock, client receipts and statements,
' movements, purchase orders, sales orders with their lines and credit lines, stock takes,
' supplier invoice balances and a WooCommerce export lookup. The class keeps no state of its own.
' Each line clears one entity's CacheItemList without reading any other.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_OurBottling
	Public Class CacheExpiry
		''' <summary>
		''' Called without an instance. The clears run one after another with no error handling, so
		''' if one Clear throws, the lists after it keep their cached items and the exception
		''' reaches the caller.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' Bonded pick list headers and items, each with its single and list cache.
			RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
			' Bonded stock purchase, sale and summary caches, including their search variants.
			RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
			' Broking stock caches.
			RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
			RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
			' Client receipt, reconciliation and statement caches.
			RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			' Stock movement caches, including the discontinuation and report views.
			RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
			RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
			' Purchase order caches for the record itself and its list, search, delivery check-in,
			' analysis, recipient, return and unallocated views.
			RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
			' Sales order header caches, including the invoice, dispatch, editor and report views.
			RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			' Sales order credit line and sales order line caches; the line views cover dispatch,
			' pick, pending, analysis, search, short quantity and lookup data.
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
			' Stock take, supplier invoice balance and WooCommerce export caches end the list.
			RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
			RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
