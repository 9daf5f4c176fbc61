Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.LoginSession_Overnight
''' <summary>
''' Clears the cached lists that LoginSession_Overnight changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.LoginSession.CacheItemList.Clear()
    End Sub

End Class
End Namespace
