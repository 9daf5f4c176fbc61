' Empties the in-memory cache lists of 68 data-layer entries in one shared call, so the next read
' of any of them goes back to the database instead of a stored snapshot. The method keeps no state
' of its own and takes no arguments. It reaches each entry through its static CacheItemList on
' RENNONOR.DataLayer and clears them one by one. The entries cover pick lists, bonded stock
' purchases and sales, client receipts, movements, products, purchase orders, sales orders and
' supplier invoices.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedPickList_OurDutyOnlyPurchase
    ''' <summary>
    ''' Holds only the shared expiry method, so callers use it through the class name and never need
    ''' an instance.
    ''' </summary>
    Public Class CacheExpiry


        ''' <summary>
        ''' This gets called when this procedure gets called. This is because the process procedures
        ''' maniupluate the source tables (vex. does an update or insert) and so the cache needs to be
        ''' expired to ensure we go back to source data, not some old snapshot
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The clears run one after another with no error handling. If any Clear throws, the
            ' entries below it keep their cached data and the exception passes up to the caller.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            ' The bonded stock purchase and sale lists are cleared together with their _Search
            ' variants. This makes both search results and detail views reload from the source.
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
            ' Client receipt, reconciliation and statement lists are cleared here too, so balances
            ' shown from them are rebuilt on their next read.
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            ' Every purchase order view is cleared here, from the single order through to the
            ' list, search, delivery check-in, GRNI analysis, stock return and unallocated lists.
            ' A new purchase order view that reads the same tables needs its own line here, or it
            ' will keep serving the old cached rows.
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
            ' The sales order and sales order line views are cleared in full, including the
            ' dispatch, pick, pending, short quantity and analysis lists. Any of these may hold
            ' rows touched by the same source tables.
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
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
            ' The entries are kept in alphabetical order. That makes it easy to see where a new
            ' entry belongs, and whether one is already listed, when adding to this method.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub


    End Class
End Namespace
