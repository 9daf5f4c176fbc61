Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_ClientDutyPaidRedemption

	''' <summary>
	''' Clears the cached lists of bonded pick lists and of the order, stock, purchase and receipt
	''' data that bonded pick list processing affects.
	''' </summary>
	Public Class CacheExpiry


#Region "Expiry"

		''' <summary>
		''' Each Clear drops every entry of that list, whatever parameters it was cached under, so
		''' the next Get on each of them reads the database again. A list left out here keeps
		''' serving its old rows until its own expiry time passes. Nothing here depends on the order
		''' of the calls.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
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
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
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
			RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()

			' The credit line and order line lists are cleared as well as the order-level lists,
			' because each list holds its own cached rows.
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

			RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
			RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()


		End Sub

#End Region

	End Class

End Namespace
