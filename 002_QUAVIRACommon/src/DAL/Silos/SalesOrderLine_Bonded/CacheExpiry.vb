' Empties the cached results of many other data-layer silos after a bonded sales order line is
' saved, so later reads of those objects go back to the database instead of returning data from
' before the change. API.Save calls it from its Finally block, so the clearing happens whether the
' save succeeded, failed or never connected. Each statement clears one silo's CacheItemList,
' reached through RENNONOR.DataLayer, with no condition and no return value.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_Bonded 
''' <summary>
''' Holds no state; its single shared method is called without creating an instance.
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Takes no argument, so it clears every listed cache whichever order or line changed. A new
	''' silo whose results depend on bonded sales order lines needs its own line here to be cleared
	''' after a save.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		'** Delete all SPs that load related objects and could contain data that is affected by the change to the SalesOrderLine_Bonded object.
        
    	RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
    	' Entries follow the alphabetical order of silo names, which makes it easy to check
    	' whether a silo is already listed before adding one.
    	RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
    	RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
    	RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
    	' Single-item, list and search silos of the same entity are cleared by separate
    	' statements, as with BondedPickList and BondedPickList_List, because each is reached
    	' through its own CacheItemList.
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
    	' The clears run one after another with no lock around the whole set, so code on another
    	' thread may briefly see some caches already emptied and others not yet.
    	RENNONOR.DataLayer.Client.CacheItemList.Clear()
    	RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
    	RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    	RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
    	RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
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
    	' Movement and purchase order silos are emptied as well, so their next lookups start from
    	' an empty cache.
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
    	' The sales order and sales order line silos are cleared here, including the plain
    	' SalesOrderLine silo and its list, search and analysis variants.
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
    	' Stock take, supplier invoice, voucher and WooCommerce silos end the list, and the method
    	' returns once the last of these caches is cleared.
    	RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
    	RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
    	RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
    	RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
    	RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
    	RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
    	RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
    	RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    	RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
    	RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
	End Sub

End Class
End Namespace
