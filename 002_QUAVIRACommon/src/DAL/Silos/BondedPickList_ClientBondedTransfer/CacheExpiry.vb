' Clears the in-memory cache lists of many data-layer objects reached through RENNONOR.DataLayer,
' including bonded pick lists, bonded stock, client receipts, movements, purchase orders, sales
' orders and their lines, stock takes and supplier invoice balances. A single shared method does
' all the work and keeps no state of its own, so it can be called at any time. Callers run it
' after a process has changed data in the database, so that later reads cannot return stale cached
' rows for any of these objects.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_ClientBondedTransfer
''' <summary>
''' Holds no fields and needs no instance, since its only member is shared.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Clears every listed cache in turn with no return value. Single-record, list, search, report
    ''' and lookup variants of the same object are all cleared, because each keeps its own separate
    ''' CacheItemList and each could hold rows the process changed.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        ' The purchase, sale, duty and summary caches for bonded stock are cleared together, as a
        ' process can affect both sides of a bonded stock movement.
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
        ' The movement caches are cleared here, including the report-oriented variants, which each
        ' hold their own copy of movement data.
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        ' Each purchase order view cache is cleared, from unallocated and stock-return lists to
        ' search results, since each is a separate cache of order data.
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        ' The sales order and sales order line caches are the largest group; every grid, dispatch,
        ' pick, pending and analysis list among them is cleared.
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
        ' Stock take caches and the remaining supplier and export caches are cleared last, which
        ' ends the set of caches this method expires.
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub
End Class
End Namespace
