' Tracks the cached purchase order search. IsValid returns False when there is no cache item. It
' also returns False, and clears the item, when the data layer no longer has the item or its
' expiry time has passed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder.Selector

Module Grid_DATA

  ' Cache Item.
  Public Property CacheItem As CacheItem

  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) Then
      Return False
    End If

    If (Not DataLayer.PurchaseOrder_Search.CacheExists(CacheItem.CacheItemID)) _
                  OrElse (CacheItem.ExpiryDateTime <= Date.Now()) Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function

End Module

End Namespace
