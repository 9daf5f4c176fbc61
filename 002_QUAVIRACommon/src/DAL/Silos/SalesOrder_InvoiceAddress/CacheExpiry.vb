' Empties the cache lists of the data-layer silos named below, each reached through the shared
' RENNONOR.DataLayer object, so that no entry cached before a save stays in them. The shown caller
' is API.Save, which runs it from its inner Finally after every attempt that gets as far as
' creating a connection, whether the procedure succeeded or not. The class keeps no state and
' takes no arguments; the lists belong to the silo instances held on DataLayer. The
' SalesOrder_InvoiceAddress silo's own list is not among those cleared.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_InvoiceAddress
''' <summary>
''' Holds only a shared method, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears whole lists rather than removing entries by ID, so cached items for unrelated orders,
    ''' clients or suppliers are dropped too. The lines are independent of one another and sit in
    ''' alphabetical order, so their order does not change the result. A silo that should be
    ''' refreshed after this save only has its list emptied if it has a line here.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Single-item and list or search forms of the same name each keep their own CacheItemList,
        ' so both are cleared; clearing one would leave the other's entries in place.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
        ' The Bonded and Broking lists, again with their _List and _Search forms each cleared
        ' separately.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' Client lists, including receipt, statement and invoice summary variants; a line left out
        ' here would keep its earlier entries after the save.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        ' The two CommType lookups are keyed by different objects but both are emptied in full.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' Movement and its two report forms, each a separate list.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        ' Product_BySalesOrder and the PurchaseOrder lists, among them the search and unallocated
        ' forms.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        ' SalesOrder and its list, editor, report and unallocated forms; each has its own list to
        ' empty.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        ' Credit-line and order-line lists, including their grid, pick, pending, analysis and
        ' search forms, each emptied in full.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' Supplier lists and SupplierInvoice_Balance.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        ' VoucherNo and its list and search forms.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
        ' The WooCommerce export and import log lists are emptied by the same address save.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        ' Last entry; once the method returns, every list named here is empty until entries are
        ' added to it again.
        Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
