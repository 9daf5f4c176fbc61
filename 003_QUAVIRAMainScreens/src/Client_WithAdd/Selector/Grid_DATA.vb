' Holds the grid's cached item and reports whether it is still usable, dropping it once the data
' layer lacks it or its expiry passes.
Imports QUAVIRA.Common.Helpers

Namespace Client_WithAdd.Selector
Module Grid_DATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Client_Search.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function
End Module
End Namespace
