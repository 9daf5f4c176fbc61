' Empties the caches of the listed data silos whose data bonded stock processing can change, so
' each silo's next read goes back to the database. BondedStock_Multi Execute calls it in its
' Finally block, so it runs whether the process call succeeded or failed.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStock_Multi
Public Class CacheExpiry

  ''' <summary>
  ''' Clears all sixteen lists outright instead of matching keys, so every cached item in these
  ''' silos is dropped whatever its filters.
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
    RENNONOR.DataLayer.Movement.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
    RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
    RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
    RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
    RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
  End Sub

End Class
End Namespace
