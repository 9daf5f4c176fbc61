Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ErrorLog_Retry
''' <summary>
''' Clears the cached lists that ErrorLog_Retry changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()
    End Sub

End Class
End Namespace
