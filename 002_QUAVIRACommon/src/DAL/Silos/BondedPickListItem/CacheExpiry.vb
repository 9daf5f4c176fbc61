' Empties the cache lists of this silo and seven others held by RENNONOR.DataLayer, so the items
' they held are dropped. Save calls it from its Finally block, after every attempt, successful or
' not.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL

Namespace DAL.Silos.BondedPickListItem

  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
