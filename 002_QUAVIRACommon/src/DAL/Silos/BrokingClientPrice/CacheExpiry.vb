' Clears the cached lists of BrokingClientPrice and four related silos after a price change, so
' results cached before the change are not served. Both methods clear the same five lists.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BrokingClientPrice
Public Class CacheExpiry

  ''' <summary>
  ''' Called from Save's Finally block, so it runs whether or not the save succeeded.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
    RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
    RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Called from Delete's Finally block, so it also runs after a failed delete.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
    RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
    RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
    RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
  End Sub

End Class
End Namespace
