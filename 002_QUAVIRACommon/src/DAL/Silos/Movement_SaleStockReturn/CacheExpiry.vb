' Empties the stored items of sixteen caches held on RENNONOR.DataLayer in one shared call that
' takes no arguments and keeps no state of its own. It covers bonded stock, movement, stocktake
' and product export data, so later reads of those caches cannot be answered from entries stored
' before a change.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_SaleStockReturn
Public Class CacheExpiry

   ''' <summary>
   ''' Each list is cleared whole rather than by ID, so every entry in these sixteen caches goes,
   ''' not only the entries touched by the change.
   ''' </summary>
   Public Shared Sub ExpireProcessRelatedCache()

      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
      RENNONOR.DataLayer.Movement.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
      RENNONOR.DataLayer.StockTake.CacheItemList.Clear
      RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear

   End Sub

End Class
End Namespace
