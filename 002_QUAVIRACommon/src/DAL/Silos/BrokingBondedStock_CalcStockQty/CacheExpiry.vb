' Clears the cached lists of three other silos after the bonded-stock quantity process runs, so
' data cached before the run is no longer served.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BrokingBondedStock_CalcStockQty
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
    RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
  End Sub
End Class
End Namespace
