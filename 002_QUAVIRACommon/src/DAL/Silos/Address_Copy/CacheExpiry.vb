Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Address_Copy

''' <summary>
''' Clears the whole Address cache and every dependent cache in full; nothing here is keyed by the
''' address that changed.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Called from the Finally of Address_Copy's Execute, so it runs after every attempt, failed or
    ''' not. A new silo whose cached results contain address data has to be added here, or it keeps
    ''' returning rows from before the copy.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        'Silo
        RENNONOR.DataLayer.Address.CacheItemList.Clear()

        'Dependencies
        RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
        ' Sales order delivery and invoice addresses have their own caches apart from Address, so
        ' both the single and list variants are cleared.
        RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        ' None of these calls has its own error handler, so if any Clear throws, every cache after
        ' it in this sequence keeps its stale entries. Because the caller runs this from a Finally
        ' block, such an exception would also replace any exception already propagating from the
        ' copy.
        RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
        ' From here the dependent caches are listed in alphabetical order of type name. A new silo
        ' can go in at its sorted place, and a missing one can be found by scanning. The method
        ' reads nothing back between calls, so order only decides which caches stay stale if a
        ' call throws.
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' The single-record Client cache and its list, search and simple-list variants each have
        ' their own CacheItemList and need their own call. Clearing one leaves the others holding
        ' rows from before the copy.
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        ' Invoice summary, receipt, reconciliation and statement caches sit next to the client
        ' caches. The statement email list is among them, so each is emptied in the same pass.
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        ' These lookups are named after client invoice summaries and purchase orders, and they are
        ' cleared here along with those families.
        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        ' Every PurchaseOrder variant is cleared, including the lists, search, recipient,
        ' stock-return and unallocated sets. Leaving one out would let that view keep serving
        ' pre-copy rows while the others reload.
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        ' SalesOrder and SalesOrderLine caches form the largest group. Reports, grids, pick and
        ' dispatch lists are all emptied regardless of which orders used the copied address.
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
        ' This email-address variant is separate from SalesOrderLine_SalesAnalysis above and has
        ' its own CacheItemList, so it needs its own call.
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' The Supplier caches and the supplier invoice balance end the sequence. The method
        ' returns nothing, so the caller cannot tell which caches were emptied.
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()

    End Sub
End Class

End Namespace
