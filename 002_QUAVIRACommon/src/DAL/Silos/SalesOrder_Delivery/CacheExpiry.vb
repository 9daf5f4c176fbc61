Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SalesOrder_Delivery
  ''' <summary>
  ''' Cache clearing run after a sales-order delivery is saved.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Empties each listed cache in full rather than removing single items. Any further cache whose
    ''' data a delivery save can change has to be added to this list to be cleared with the rest.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' The caches are emptied one at a time in the order listed, which is alphabetical by
      ' data-layer name apart from the flag near the end. No clear here reads or depends on
      ' another, so a new cache can go in at its alphabetical place. If any Clear throws, the
      ' method stops there and every cache below it keeps its old contents.
      DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
      DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
      DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
      DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
      ' Bonded pick lists and bonded stock purchase and sale details are cleared as a set,
      ' covering the single-item caches and their _List, _Search and summary forms together.
      DataLayer.BondedPickList.CacheItemList.Clear()
      DataLayer.BondedPickList_List.CacheItemList.Clear()
      DataLayer.BondedPickListItem.CacheItemList.Clear()
      DataLayer.BondedPickListItem_List.CacheItemList.Clear()
      DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
      DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
      DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
      DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
      DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
      DataLayer.BondedStockSummary.CacheItemList.Clear()
      DataLayer.BrokingBondedStock.CacheItemList.Clear()
      DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
      ' The whole client group goes at once, statements and receipts included. The next read of
      ' any client, statement or receipt finds nothing cached, whichever client the saved delivery
      ' belonged to.
      DataLayer.Client.CacheItemList.Clear()
      DataLayer.Client_DirectDebitList.CacheItemList.Clear()
      DataLayer.Client_List.CacheItemList.Clear()
      DataLayer.Client_Search.CacheItemList.Clear()
      DataLayer.Client_SimpleList.CacheItemList.Clear()
      DataLayer.ClientReceipt.CacheItemList.Clear()
      DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
      DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
      DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
      DataLayer.ClientStatement.CacheItemList.Clear()
      DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
      DataLayer.ClientStatement_List.CacheItemList.Clear()
      DataLayer.ClientStatementReceipt.CacheItemList.Clear()
      DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
      DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ' Stock movement caches and the purchase-order caches that follow are cleared here too, so
      ' any of them can change when a delivery is saved.
      DataLayer.Movement.CacheItemList.Clear()
      DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      DataLayer.PurchaseOrder.CacheItemList.Clear()
      DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      ' Every sales-order cache is cleared here, from editor and list data to invoice and report
      ' data, so none of them is left holding the pre-save state.
      DataLayer.SalesOrder.CacheItemList.Clear()
      DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
      DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
      ' After this, a dispatch-list Get finds no cached item and queries the stored procedure
      ' again, so a saved delivery is not hidden by an older list.
      DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
      DataLayer.SalesOrder_Editor.CacheItemList.Clear()
      DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
      DataLayer.SalesOrder_List.CacheItemList.Clear()
      DataLayer.SalesOrder_Report.CacheItemList.Clear()
      DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
      DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
      DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
      ' The sales-order line caches cover grids, pick lists, pending and short quantities, and
      ' sales analysis. They are cleared together with the order-level caches above.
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
      DataLayer.VoucherNo.CacheItemList.Clear()
      DataLayer.VoucherNo_List.CacheItemList.Clear()
      DataLayer.VoucherNo_Search.CacheItemList.Clear()
      ' The WooCommerce export and import-log caches are also cleared as part of the delivery
      ' save.
      DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
      DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
      DataLayer.WooCommerceImport_LogCount.CacheItemList.Clear()
      ' Set right after the log-count cache is cleared. Keep it below that line so the flag is
      ' never raised while the old count is still cached.
      IsRefreshMenuCount = True
      ' The import log list and retry list are cleared after the flag is set. The method runs
      ' straight through, so a caller sees the flag raised and all the listed caches empty only
      ' once it returns.
      DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()
      DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
