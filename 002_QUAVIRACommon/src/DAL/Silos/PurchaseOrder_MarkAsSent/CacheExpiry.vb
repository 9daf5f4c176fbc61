' Drops cached data for a fixed set of DataLayer members by clearing each one's CacheItemList, so
' those members no longer hold items cached before the purchase order procedure ran. The
' mark-as-sent API calls ExpireProcessRelatedCache from its Finally block after running its
' procedure, whether or not the procedure succeeded. The class keeps no state, and the list
' written out here alone decides which caches are dropped.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.PurchaseOrder_MarkAsSent
''' <summary>
''' The class holds no instance state, and its one method is Shared, so it is called without
''' creating an instance.
''' </summary>
Public Class CacheExpiry
    
    ''' <summary>
    ''' The lists are cleared one after another. An exception from any Clear stops the rest and
    ''' propagates to the caller. When that caller is Execute's Finally block, the exception leaves
    ''' Execute in place of its normal return of the result.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Entries run in alphabetical order of member name, which makes it easy to check whether a
        ' member is already listed before adding one. A member left out keeps its cached items
        ' after the procedure runs.
        DataLayer.BondedPickList.CacheItemList.Clear()
        DataLayer.BondedPickList_List.CacheItemList.Clear()
        DataLayer.BondedPickListItem.CacheItemList.Clear()
        DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        DataLayer.BondedStockSummary.CacheItemList.Clear()
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        DataLayer.ClientReceipt.CacheItemList.Clear()
        DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        DataLayer.ProductItemCost_List.CacheItemList.Clear()
        DataLayer.PurchaseOrder.CacheItemList.Clear()
        DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        DataLayer.SalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
        ' This is the last entry. A DataLayer member whose cache should be dropped after this
        ' procedure has to be added to this list by hand, because nothing here discovers caches on
        ' its own.
        DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub
    
End Class
End Namespace
