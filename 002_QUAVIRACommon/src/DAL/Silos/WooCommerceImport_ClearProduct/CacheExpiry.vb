Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.WooCommerceImport_ClearProduct
''' <summary>
''' Clears the cached lists that WooCommerceImport_ClearProduct changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
    End Sub

End Class
End Namespace
