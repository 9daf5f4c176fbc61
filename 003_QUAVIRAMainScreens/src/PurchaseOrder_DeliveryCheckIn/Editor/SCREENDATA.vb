' Keeps one shared cache entry for the screen and reports whether it can still be used.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder_DeliveryCheckIn.Editor
Module SCREENDATA

    Property CacheItem As CacheItem

    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An entry that is missing from the store, or is at or past its expiry, gets cleared, so
        ' later calls return False at once.
        If Not DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
