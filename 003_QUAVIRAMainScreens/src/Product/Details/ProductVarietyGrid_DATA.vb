' Validates the cached product variety grid entry together with an optional cached variety lookup
' entry. IsValid fails when either is gone from its data layer cache or has expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Product.Details
Module ProductVarietyGrid_DATA
  Public Property CacheItem As CacheItem
  Public Property VarietyID_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    ' The main entry is checked first, and an expired or missing one is cleared before returning
    ' False.
    If Not RENNONOR.DataLayer.ProductVariety.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' The variety lookup is optional: when it is Nothing, only the main entry decides validity.
    If VarietyID_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.Variety.CacheExists(VarietyID_CACHEITEM.CacheItemID) Or VarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        VarietyID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function

End Module
End Namespace
