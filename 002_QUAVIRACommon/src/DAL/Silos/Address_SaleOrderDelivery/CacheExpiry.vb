' Clears the cache item lists of a fixed set of RENNONOR.DataLayer silos whose names cover
' addresses, bonded stock, clients, receipts and statements, movements, purchase and sales orders
' and their lines, suppliers, vouchers and WooCommerce import and export. Save in the API class
' calls ExpireSaveRelatedCache from its Finally block, so this runs after every save attempt that
' gets that far, whether it succeeded or failed. Besides clearing lists, it sets
' RENNONOR.IsRefreshMenuCount to True partway through. The calls do not depend on each other;
' their order matters only when one of them throws.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Address_SaleOrderDelivery
''' <summary>
''' Holds no state of its own; everything it touches is reached through RENNONOR.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Shared and parameterless, so callers need no instance. The clears run one after another with
    ''' no lock around them, so another thread can see some silos already cleared and others not yet
    ''' cleared. If any Clear throws, every later line is skipped, including the menu count flag if
    ''' it has not been set yet, and the exception passes to the caller.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Expire other silos' caches where changes in this silo affect those caches' contents.
        RENNONOR.DataLayer.Address.CacheItemList.Clear()
        ' Address silos: the list form and the sales order delivery and invoice variants, each
        ' with its list.
        RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
        ' Bonded pick list silos, for both the header and the item, each with its list form.
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        ' Bonded stock purchase, sale and summary silos with their search forms, followed by the
        ' broking stock lists.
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
        ' Client silos, from the single client through the direct debit, search and simple lists.
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
        ' Client receipt, balance and reconciliation silos.
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        ' Client statement silos, including the email list and the receipt and sales order forms.
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        ' CommType silos for client invoice summaries and for purchase orders.
        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' Movement silos, including the discontinuation stock and wine searcher report forms.
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        ' Product by sales order, then every purchase order silo listed here, from delivery
        ' check-in to unallocated.
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        ' Sales order silos, covering the editor, dispatch, invoice, report and unallocated views.
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        ' Credit line and sales order line silos, from grid, dispatch and pick lists to analysis,
        ' search and short quantity forms.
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
        ' Supplier and supplier invoice balance silos.
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        ' Voucher number silos in single, list and search form.
        RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
        ' WooCommerce export and import log silos; the import log clears are split around the menu
        ' count flag.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_LogCount.CacheItemList.Clear()

        RENNONOR.IsRefreshMenuCount = True  'the next time MenuCounts is used, a latest version will be loaded from the database

        ' Cleared after the flag is set, so an exception here leaves the flag True but these two
        ' lists uncleared.
        RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

    End Sub

End Class
End Namespace
