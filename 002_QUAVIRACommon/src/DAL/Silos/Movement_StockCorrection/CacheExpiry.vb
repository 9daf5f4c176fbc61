' Clears the stored items of sixteen caches on RENNONOR.DataLayer.
' Movement_StockCorrection.API.Execute calls it from its Finally block, so it runs after each
' attempt to apply a stock correction.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_StockCorrection
Public Class CacheExpiry

   ''' <summary>
   ''' Clearing goes by whole list, not by product or location ID, so one correction drops every
   ''' entry in all sixteen caches, and any cache missing from this list keeps entries from before
   ''' the correction.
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
