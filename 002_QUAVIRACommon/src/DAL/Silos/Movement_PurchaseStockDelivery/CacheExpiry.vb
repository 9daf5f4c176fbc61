Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_PurchaseStockDelivery

  ''' <summary>
  ''' Clears the cached lists that a purchase stock delivery can leave out of date. A class of the
  ''' same name in the Movement_PurchaseStockReturn namespace clears a shorter list, and every list
  ''' it clears is also cleared here.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Each list is emptied whole rather than per record, so the next read of any of them goes back
    ''' to the database. Any new cached list that depends on delivered stock needs a line here, or
    ''' it keeps serving figures from before the delivery. If one Clear throws, the lists after it
    ''' stay filled.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Empties a fixed set of cached lists held under RENNONOR.DataLayer, one Clear call per
      ' type, in a single pass. The method has no arguments, no return value and no state of its
      ' own. Nothing is read back or checked between calls, so it does the same work however much
      ' or little the delivery touched. Callers should run it once the delivery is saved. A
      ' cleared list refills from the database on its next read, so clearing before the save lets
      ' a read in between refill it with figures from before the delivery.
      RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
      ' Entries are grouped by type name, so a new line belongs beside the rest of its family,
      ' where a missing or repeated entry is easy to see.
      RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
      ' The sale-side bonded lists follow the purchase-side ones in the same four forms: details,
      ' duty, summary and search. This lets the two sides be checked against each other line by
      ' line.
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
      ' Lists outside stock, such as client receipts and statements, are in the set too. Leaving
      ' one out keeps it on pre-delivery data until something else clears it.
      RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
      ' The PurchaseOrder family is the largest group. The order, its credit lines, its lines and
      ' each list, search, check-in and stock return form of both are cleared one by one.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
      ' The SalesOrder family is cleared in full in the same way: order and lines, with their
      ' dispatch, invoice, report, pick and analysis forms.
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
      RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
      ' Stock take lists close the stock-related part. The last three lines cover supplier invoice
      ' balance, supplier invoice reconciliation and the WooCommerceExport lookup by SKU.
      RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
      RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
      RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
      ' As the last line, this lookup stays filled whenever any earlier Clear throws.
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
