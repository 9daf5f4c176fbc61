' Holds the grid's main cache entry and an optional child entry, and reports whether the grid data
' is still usable. IsValid clears any entry it finds missing from its cache or expired, so the
' caller can tell that the data must be reloaded.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client

Namespace ClientPriceGroup.List

Module Grid_DATA
    Public Property CacheItem As CacheItem
    Public Property ChildCacheItem As CacheItem


    Public Function IsValid() As Boolean
        ' An unset main entry is always invalid, while an unset child entry is allowed.
        If CacheItem Is Nothing Then
            Return False

        Else
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheExists(CacheItem.CacheItemID) _
            Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) < 1 Then
                CacheItem = Nothing
                Return False
            End If
        End If

        ' This runs only after the main entry has passed. The child entry is checked against the
        ' Client_List cache, with an expiry equal to now counted as expired.
        If ChildCacheItem IsNot Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheExists(ChildCacheItem.CacheItemID) _
            Or DateTime.Compare(ChildCacheItem.ExpiryDateTime, DateTime.Now) < 1 Then
                ChildCacheItem = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module

End Namespace
