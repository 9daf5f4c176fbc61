' Empties the whole cache list of each silo reached through RENNONOR.DataLayer, all in one shared
' method. The API.Execute in this namespace calls it from its Finally block after the procedure
' runs, whether the call succeeded or failed. Each list is wiped entirely rather than only the
' entries for the affected order, so nothing cached before the process outlives it. The method
' keeps no state of its own and takes no arguments.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_AddFromClientPrice
  Public Class CacheExpiry

    ''' <summary>
    ''' The lists are cleared one after another in the order written. If any silo or its list is
    ''' Nothing, the access throws and the later lists stay uncleared. In API.Execute that exception
    ''' then leaves its Finally block before the connection is closed.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Entries are kept in name order, with the single form before its list form, which shows
      ' where a new silo belongs.
      RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
      RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
      RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
      ' The bonded pick-list and bonded stock purchase, sale and summary silos are all cleared,
      ' search variants included, not only those holding the sale itself.
      RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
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
      ' Every client silo is cleared, from the single client through its lists, receipts,
      ' reconciliation and statements.
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      ' The purchase-order silos are cleared along with the sales-order ones that follow, in all
      ' their list, search, report and unallocated forms.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
      ' The sales-order line silos come after the credit-line ones, and each view of the lines is
      ' cleared, from grid and pick lists to sales analysis.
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
      RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
      ' The voucher silos and the WooCommerce export and import silos close the list; any silo
      ' added here is cleared on every call from API.Execute.
      RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
      RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
      RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
      RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
      RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
