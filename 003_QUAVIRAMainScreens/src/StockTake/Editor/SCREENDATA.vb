Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace StockTake.Editor
''' <summary>
''' Module-level, so the cache items are shared by every editor instance.
''' </summary>
Module SCREENDATA

    Property LocationIDComboBox_CACHEITEM As CacheItem
    Property StockTakeTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Valid only when both cache items exist, are still known to their data layer cache and have
    ''' not expired; an expiry equal to now counts as expired. An invalid item is set to Nothing, so
    ''' later checks fail at once until RefreshControls reloads it.
    ''' </summary>
    Public Function IsValid() As Boolean
        If LocationIDComboBox_CACHEITEM Is Nothing OrElse StockTakeTypeIDComboBox_CACHEITEM Is Nothing Then Return False
        If Not DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            LocationIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If Not DataLayer.StocktakeType.CacheExists(StockTakeTypeIDComboBox_CACHEITEM.CacheItemID) Or StockTakeTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            StockTakeTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
