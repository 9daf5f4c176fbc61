' Clears the in-memory caches of the data-layer silos whose data a processed import-log retry can
' change, and raises the menu-count refresh flag. Execute in the retry silo calls it in its
' Finally block, so it runs after every attempt. After a clear, the next lookup in a cleared silo
' finds nothing cached; for the retry-list silo, that means Get queries SQL again.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.WooCommerceImport_LogRetry

Public Class CacheExpiry
    ''' <summary>
    ''' Each line calls Clear on one silo's CacheItemList; the calls do not depend on each other, so
    ''' the order only matters to readers.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Movement.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
        RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear
        RENNONOR.DataLayer.WooCommerceImport_LogCount.CacheItemList.Clear
        ' Set next to the import-log count cache clear, so anything that reads IsRefreshMenuCount
        ' sees a request after each retry.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear
        ' Makes the next WooCommerceImport_LogRetryList Get rerun
        ' usp_GetWooCommerceImport_LogRetryList instead of reusing cached rows.
        RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear
    End Sub
End Class

End Namespace
