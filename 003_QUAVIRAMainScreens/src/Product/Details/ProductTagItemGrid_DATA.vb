' Validates the cached tag item grid entry together with an optional cached tag lookup entry.
' IsValid fails when either is gone from its data layer cache or has expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Product.Details
Module ProductTagItemGrid_DATA
  Public Property CacheItem As CacheItem
  Public Property ProductTagID_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    ' The main entry is checked first, and an expired or missing one is cleared before returning
    ' False.
    If Not RENNONOR.DataLayer.ProductTagItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' The tag lookup is optional: when it is Nothing, only the main entry decides validity.
    If ProductTagID_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) Or ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductTagID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function

End Module
End Namespace
