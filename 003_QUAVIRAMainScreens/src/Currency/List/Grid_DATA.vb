' Holds the single module-wide cache item for the currency list and reports whether it is still
' usable.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Namespace Currency.List
Module Grid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' An item expiring exactly now counts as stale; a stale or missing item is cleared, so
        ' later calls return False at the first check.
        If Not RENNONOR.DataLayer.Currency.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
