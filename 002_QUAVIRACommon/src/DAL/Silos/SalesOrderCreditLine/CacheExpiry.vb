' Clears cached result lists held by DataLayer members when a sales order credit line is saved or
' deleted, so data read through them is not left stale by the change. Both shared subs take no
' arguments and clear the same thirty-four lists. The lists cover this silo's own lists, sales
' order and sales order line lists, client receipt and statement lists, movement and product
' lists, and bonded or broking stock lists. Nothing is keyed by the changed row, so every cached
' entry in those lists is dropped, not just the affected ones. The subs keep no state of their
' own; the only shared state is the lists themselves.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SalesOrderCreditLine
''' <summary>
''' Holds only shared subs, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Any tables that contain column(s) that are associated with another table by key should be connected
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Each Clear empties one list in place, so later lookups through that member find none of
        ' the entries cached before the save.
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        DataLayer.ClientReceipt.CacheItemList.Clear()
        DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        ' This silo's own list and its grid list are cleared along with the others; otherwise the
        ' saved credit line could still be served from them with its old values.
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
    End Sub

    ''' <inheritdoc cref="ExpireSaveRelatedCache"/>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' The delete path clears exactly the same lists as the save path, so keep both subs in
        ' step when adding or removing a list.
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        DataLayer.ClientReceipt.CacheItemList.Clear()
        DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.Product_BySalesOrder.CacheItemList.Clear()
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
    End Sub

End Class
End Namespace
