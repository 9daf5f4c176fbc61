' Holds the screen's cache entries as module-level shared state. IsValid returns False, clearing
' the entry, when the main entry is missing, unknown to the data layer, or expired at or before
' now. The optional stock type entry is checked the same way only when set.
Imports QUAVIRA.Common.DAL.Framework
Namespace SupplierQuote.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property StockTypeIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheExists(CacheItem.CacheItemID) _
          Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        If Not StockTypeIDComboBox_CACHEITEM Is Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeIDComboBox_CACHEITEM.CacheItemID) _
             Or StockTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If

        Return True

    End Function

End Module
End Namespace
