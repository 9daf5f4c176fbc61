Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUserRoleSecurity_Refresh
''' <summary>
''' Clears the cached lists that DBUserRoleSecurity_Refresh changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
