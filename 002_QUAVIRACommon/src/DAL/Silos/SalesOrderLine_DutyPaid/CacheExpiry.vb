' Drops every cached item held by a fixed set of RENNONOR.DataLayer objects, covering addresses,
' bonded stock and pick lists, clients with their receipts and statements, movements, purchase
' orders, sales orders and their lines, vouchers, and WooCommerce import and export data. One
' shared method does all the work. It takes no input, keeps no state of its own and returns
' nothing, so it can be called any number of times. A repeat call only clears whatever has been
' cached since the previous call.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_DutyPaid
''' <summary>
''' Holds no instance state, and its one member is Shared, so callers use
''' CacheExpiry.ExpireSaveRelatedCache() without creating an object.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Clears each listed cache in turn with no error handling, so if one Clear call throws, the
  ''' exception leaves this method and every list after that one keeps its items. Any data-layer
  ''' object not named here keeps its cache, so a new object whose cached data depends on this save
  ''' needs its own line.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' Delivery and invoice address caches, in both their single-item and list forms.
    Call RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
    ' Bonded pick lists and their items, then the bonded stock purchase, sale, duty and summary
    ' caches, including their search variants.
    Call RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
    Call RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
    ' Client caches in every form listed: single, lists, search, direct debit, receipts with
    ' balances and reconciliation, and statements with their receipts and sales orders.
    Call RENNONOR.DataLayer.Client.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
    Call RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
    ' CommType_ByPurchaseOrder, the Movement caches and Product_BySalesOrder are cleared next.
    Call RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
    Call RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
    ' Purchase order caches, including the delivery check-in, GRNI analysis, recipient, stock
    ' return and unallocated lists.
    Call RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
    ' Sales order caches for the editor, dispatch, invoice, report, tasting notes and unallocated
    ' views.
    Call RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
    ' Credit line and sales order line caches, covering the dispatch, pick, pending, short
    ' quantity, analysis, VCIS and search forms.
    Call RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
    Call RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
    ' Supplier invoice balances and the VoucherNo caches.
    Call RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
    Call RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
    Call RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
    Call RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
    ' The WooCommerce export and import log caches are the last ones cleared.
    Call RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    Call RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
    Call RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
  End Sub

End Class
End Namespace
