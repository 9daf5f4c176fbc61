Option Explicit On
Option Strict On
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder

''' <summary>
''' Holds no state of its own, and its only member is shared, so it is used without creating an
''' instance.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Runs each Clear in sequence with no error handling. If one throws, the caches listed after it
  ''' stay filled while those before it are already empty. The calls don't depend on one another, so
  ''' their order only matters in that failure case. A cached type that is missing from this list is
  ''' not expired by this call and keeps whatever it held.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    ' A type and its _List, _Search or report variant are separate caches, so each one must be
    ' named here to be expired.
    RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
    RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
    RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
    RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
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
    RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
    RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
    ' SalesOrder and its variants down to SalesOrderLine_VCISList form the largest group, and the
    ' editor, dispatch, invoice-report and grid caches all lose their contents together.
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
    RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
    RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
    RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
    RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
    RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

  End Sub

End Class

End Namespace
