' Clears the cached client, contact log and supplier lists, including the ContactLog_ActionList
' items, so later reads go back to the database; Save calls it from its Finally, even when the
' save failed.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog_Client
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Raises the menu count refresh flag alongside clearing the action count cache.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
