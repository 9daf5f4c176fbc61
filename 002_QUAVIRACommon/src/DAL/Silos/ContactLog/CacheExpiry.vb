Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog
    Public Class CacheExpiry
        ''' <summary>
        ''' Clears whole cache lists rather than single items, so each listed silo re-queries on its
        ''' next Get. It is Shared and reaches the caches through RENNONOR.DataLayer, not through the
        ''' calling instance.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Set together with clearing the action-count cache, so the menu count is refreshed as
            ' well.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
