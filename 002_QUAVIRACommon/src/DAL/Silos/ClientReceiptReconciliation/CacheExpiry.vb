' Empties the in-memory caches of a fixed set of RENNONOR.DataLayer types so that later reads do
' not return cached rows left over from before a save or delete. CacheExpiry keeps no state of its
' own. Each of its two shared subs calls Clear on the CacheItemList of the same 37 data layer
' types, in the same order. Callers pick the sub that matches the operation they just finished,
' and no other call has to come first.
Imports QUAVIRA.Common.DAL.Helpers.Extensions
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.ClientReceiptReconciliation

''' <summary>
''' Has only shared members, so callers use it through the class name and never create an instance.
''' </summary>
Public Class CacheExpiry

#Region " Expire Related Cache "

    ''' <summary>
    ''' Intended for use after a save. The list covers bonded and broking stock, client receipts and
    ''' statements, stock movements, sales orders and sales order lines.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        '' Will only be expired if has any relation DB's in table
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        ' CacheItemList is reached through the type name, so each Clear empties a cache shared by
        ' all code in the process that reads through that type, not a copy owned by this caller.
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt_Unallocated.CacheItemList.Clear()
        ' The reconciliation type's own cache sits in the same flat list, and nothing here treats
        ' it differently from the other caches.
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        ' SalesOrder and its list, report, editor and dispatch variants each keep a separate
        ' cache, so each variant has to be named here to be expired.
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        ' No Clear is wrapped in error handling, so if one throws, every cache after it keeps its
        ' old contents and the exception reaches the caller.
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
        ' After the last Clear, the next read through any of these types finds an empty cache, and
        ' refilling it is left to that data layer type.
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears exactly the same caches as ExpireSaveRelatedCache. Keeping the two lists identical
    ''' means a save and a delete expire the same data.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        '' Will only be expired if has any relation DB's in table
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt_Unallocated.CacheItemList.Clear()
        ' No condition is tested before any Clear, so every listed cache is emptied on each call
        ' whatever the related tables hold.
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
    End Sub

#End Region

End Class

End Namespace
