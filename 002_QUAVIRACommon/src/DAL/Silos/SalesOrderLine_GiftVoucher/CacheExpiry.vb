' Empties a fixed set of RENNONOR data layer caches in one shared call, so that lists read after a
' save are fetched afresh instead of served from memory. The entries cover addresses, bonded stock
' and pick lists, clients, receipts and statements, movements, products, purchase orders, sales
' orders, sales order lines and credit lines, supplier invoice balances, voucher numbers, and the
' WooCommerce import and export lists. The sub keeps no state of its own and needs no instance, so
' callers only have to run it after the data behind those lists has changed. A second CacheExpiry
' class with no members is declared in the SalesOrderLine_GridList namespace.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_GiftVoucher
''' <summary>
''' Holds the save-time clearing of cached lists across the RENNONOR data layer.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Shared, so it is called as CacheExpiry.ExpireSaveRelatedCache without creating an object.
    ''' Each statement reaches a data layer entry through QUAVIRA.Common.Helpers.RENNONOR.DataLayer
    ''' and calls Clear on that entry's CacheItemList. This empties the list in place instead of
    ''' swapping in a new one, so any code holding the same list sees it empty. Nothing is returned
    ''' and no entry is checked before it is cleared.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Entries are listed in alphabetical order of their DataLayer names, so a new cache that
        ' must be dropped on save goes in at its sorted place. If any Clear throws, the sub stops
        ' there and the lists below it keep their items.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' The client lists, receipts, reconciliation and statements are all cleared in this run,
        ' so none of them still holds items cached before the save.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        ' The sales order, sales order line and credit line entries make up most of the list and
        ' cover the editor, dispatch, invoice, report, pick, search and analysis views of the same
        ' orders.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        ' The SalesOrderLine_GridList entry is cleared here too, so the grid list of order lines
        ' is dropped by this same call.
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
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        ' VoucherNo, its list and its search are cleared together, which keeps every cached view
        ' of voucher numbers in step after a save.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
        ' The WooCommerce export lookup, import log and retry list are the last entries, and each
        ' is emptied the same way as the rest.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub

End Class

End Namespace

Namespace DAL.Silos.SalesOrderLine_GridList
''' <summary>
''' Has no members. It gives the SalesOrderLine_GridList namespace a CacheExpiry type but clears
''' nothing itself; that namespace's grid list cache is emptied by ExpireSaveRelatedCache in the
''' SalesOrderLine_GiftVoucher namespace.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
