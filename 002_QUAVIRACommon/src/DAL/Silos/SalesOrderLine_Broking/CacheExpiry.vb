' Empties the cached item lists of a fixed set of silos reached through RENNONOR.DataLayer, and
' the broking sales order line Save calls it after every attempt, successful or not. Each Clear
' drops every entry of that silo, not just those tied to the saved order, so the next lookup of
' any ID there finds nothing cached. The calls are independent and run in sequence with no error
' handling, so their order matters only if one throws.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_Broking
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so no API instance is needed; each named member must exist on DataLayer and expose a
    ''' CacheItemList. Adding a silo means adding one more line of the same form. Because Save calls
    ''' this from a Finally block, an exception from any Clear leaves the later lists still filled
    ''' and propagates out of Save in place of its result.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Single-item caches are cleared together with their list and search caches, so once this
        ' sub finishes neither side holds rows from before the save.
        RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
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
        ' Client caches, including receipts and statements, are emptied as a whole, so every
        ' client lookup afterwards finds nothing cached for any client, not only the one on the
        ' saved order.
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
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        ' Purchase order caches are emptied as well, so the effect of a single line save reaches
        ' beyond the sales order silos.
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
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        ' All SalesOrderLine_ caches listed here are emptied; the SalesOrderLine_Broking silo's
        ' own CacheItemList is not among these lines.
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
        RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
        ' The WooCommerce export and import log caches come last, so they are the ones left filled
        ' if any earlier Clear throws.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
