' Tracks one cached location stock grid entry and reports whether it can still be reused.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Product.Details
Module Movement_LocationStockGrid_DATA
  Public Property CacheItem As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    ' A missing or expired entry is cleared, so later calls return False at once.
    If Not RENNONOR.DataLayer.Movement_LocationStockList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True
  End Function

End Module
End Namespace
