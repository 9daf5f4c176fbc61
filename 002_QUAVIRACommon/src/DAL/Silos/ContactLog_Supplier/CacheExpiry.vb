' Clears the cached results of the client, contact-log and supplier silos held by
' RENNONOR.DataLayer after a supplier contact-log save, so their next reads query the database
' again, and sets RENNONOR.IsRefreshMenuCount.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog_Supplier
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Client.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Raised in the same call as the ContactLog_ActionCount clear.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
