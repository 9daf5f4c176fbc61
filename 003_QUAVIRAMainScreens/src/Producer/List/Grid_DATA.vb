Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Producer.List
Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An item is kept only while the data layer still holds its cache entry and its expiry
        ' time is in the future; otherwise it is dropped, so later calls return False without a
        ' lookup.
        If Not DataLayer.Producer_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
