' Empties the cached item lists of a set of related silos held under RENNONOR.DataLayer. It keeps
' no state and takes no arguments. API.Execute calls it from its Finally block, so the clearing
' happens whether or not the stored procedure succeeded. Each line is independent of the others,
' so the order of the calls does not matter.
Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_PurchaseStockReturn
  Public Class CacheExpiry

    ''' <summary>
    ''' Calls Clear on 27 CacheItemList properties in turn. The Movement_PurchaseStockReturn silo's
    ''' own list is not among them, so API.CacheExists keeps answering from its entries.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ' The lists run in alphabetical order; another silo whose cache should be dropped after this
      ' procedure needs its own Clear line added here.
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
      RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
      RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
