' Drops every cached result held by a fixed set of data-layer silos in one shared call, grouped by
' area: addresses, bonded and broking stock, clients, receipts and statements, movements and
' products, purchase orders, sales orders and suppliers. The method takes no input and holds no
' state of its own, working only through each silo's CacheItemList. The clears run one after
' another in the order written, so the caches are emptied in turn rather than all at once.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Address_DeleteOrphans
Public Class CacheExpiry

    ''' <summary>
    ''' Every list is cleared whatever the expiry times of its items, so even results that would
    ''' still be valid are thrown away.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()


        'cache clearing order based upon the order in ADDWEBDB.

        'addresses
        RENNONOR.DataLayer.Address.CacheItemList.Clear()
        ' With its list empty, a silo whose Get works like the Address_List API finds no cached
        ' match and runs its stored procedure again on the next call.
        RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()

        'bonded stock.
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        ' Clear takes no key, so all bonded pick and detail results go, not only those tied to one
        ' order or address.
        RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()

        'broking stock.
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()

        'clients
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        ' The search and simple list caches are emptied too, so a client lookup after this call
        ' cannot be served from results held in these lists before the clear.
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()

        'receipts
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        ' Reconciliation and each client statement cache, the e-mail list among them, are reset in
        ' this same pass.
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()

        'misc
        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()

        ' Movement and product caches fall under the misc heading too; only list order separates
        ' them from the comm type caches.
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()

        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()

        'PurchaseOrders
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        ' Every purchase order view listed, from delivery check-in to unallocated orders, is
        ' emptied in one run with the others.
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()

        'sales orders.
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        ' Sales order caches form the largest group, with single-order, list, report and line
        ' caches all cleared here.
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

        'suppliers
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        ' Nothing is reloaded here; each cache stays empty until a later call fills it again.
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()


    End Sub

End Class
End Namespace
