Imports QUAVIRA.Common.Helpers

Namespace DBUserRoleSecurity.Editor
Module SCREENDATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property PermissionTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Valid only while the cache entry still exists and has not expired; a stale item is dropped.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) _
                OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
