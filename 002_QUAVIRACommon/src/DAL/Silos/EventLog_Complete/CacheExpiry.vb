Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.EventLog_Complete
''' <summary>
''' Clears the cached lists that EventLog_Complete changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.EventLog.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
    End Sub

End Class
End Namespace
