' Holds the list grid's parent and child cache items as shared module state. IsValid checks both
' against the data layer and their expiry times, clearing whichever has gone stale.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework

Namespace PurchaseOrder_DeliveryCheckIn.List
   Module Grid_DATA

#Region " CacheItem "

      Public Property CacheItem As CacheItem
      Public Property ChildCacheItem As CacheItem

      Public Function IsValid() As Boolean
         If CacheItem Is Nothing Then Return False

         ' One timestamp is used for both expiry checks, so the parent and child are judged
         ' against the same moment.
         Dim dtNow As DateTime = DateTime.Now
         If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheExists(CacheItem.CacheItemID) _
         OrElse CacheItem.ExpiryDateTime <= dtNow Then
            CacheItem = Nothing
            Return False
         End If

         ' A missing child cache is acceptable, but an existing child that has vanished or expired
         ' fails validation; only the child is cleared, and the valid parent stays set.
         If Not ChildCacheItem Is Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheExists(ChildCacheItem.CacheItemID) _
            OrElse ChildCacheItem.ExpiryDateTime <= dtNow Then
               ChildCacheItem = Nothing
               Return False
            End If
         End If
         Return True
      End Function

#End Region

   End Module
End Namespace
