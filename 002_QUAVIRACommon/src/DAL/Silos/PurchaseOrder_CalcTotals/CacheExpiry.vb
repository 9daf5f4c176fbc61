' Empties the in-memory cache list of a fixed set of RENNONOR DataLayer types through one shared
' sub that takes no input and returns nothing. It covers bonded stock, client receipts and
' statements, delivery order lines, movements, products, purchase orders, sales orders, supplier
' invoices and a product-by-SKU export. Each list is cleared as a whole rather than by item ID, so
' every cached entry of those types is gone once the sub returns. Any later read of those types
' can no longer be answered from entries that were cached before the call.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrder_CalcTotals

''' <summary>
''' Auto-generated static class that contains the method(s) containing logic to expire Cache that's relevant to a particular ProcessName 
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' The lists are cleared one after another, in alphabetical order of type name. No call uses
    ''' the result of an earlier one, so the order matters only if a Clear throws. In that case the
    ''' exception leaves this sub, and every list after the failing one keeps its entries. Only the
    ''' types named here are cleared; a type left off this list keeps its cached entries after the
    ''' call.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        
        ' These are the bonded stock caches: pick lists and their items, purchase and sale
        ' details, duty details, summaries and their searches, and the broking stock views.
        ' Entity, _List and _Search variants are all cleared together, so none of them is left
        ' holding entries from before the call while another is emptied.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' The client receipt, reconciliation and statement caches go here, including the statement
        ' view of sales orders.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        ' This clears the commission-type-by-purchase-order cache, followed by the delivery order
        ' line entity cache and its list cache.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        ' The movement cache is cleared along with its two report-style variants.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        ' The product-by-sales-order and product item cost list caches are cleared here.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
        ' The next sixteen calls clear purchase order headers, credit lines and lines, together
        ' with every list, search, analysis, delivery check-in and stock return view of them.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        ' The next twenty-two calls clear sales order headers, credit lines and lines, together
        ' with their list, grid, dispatch, pick, pending, invoice, report, analysis and lookup
        ' views.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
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
        ' The supplier invoice balance and reconciliation caches are cleared here.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
        ' The product-by-SKU export cache is the last list emptied before the sub returns.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        
    End Sub

End Class

End Namespace
