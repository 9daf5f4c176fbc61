' Holds the cached data for the stock target editor screen: one main cache item plus one per combo
' box lookup list. IsValid checks each item against its data layer cache store and its expiry
' time. The first missing or expired item is cleared and the check returns False.
Namespace StockTarget.Editor
Module SCREENDATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Public Property LocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
  Public Property ProductIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
  Public Property DefaultStockLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    ' The main item is required, so an unset one fails at once; returning Nothing from a Boolean
    ' function gives False.
    If CacheItem IsNot Nothing Then
      ' An item is stale when its store no longer holds its ID or its expiry is now or earlier;
      ' clearing it keeps it from being reused.
      If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return Nothing
      End If
    Else
      Return Nothing
    End If

    ' Combo box items are optional, so an unset one passes. Checking stops at the first stale
    ' item, and later items keep their values.
    If LocationIDComboBox_CACHEITEM IsNot Nothing Then
      If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) = False OrElse LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        LocationIDComboBox_CACHEITEM = Nothing
        Return Nothing
      End If
    End If

    If ProductIDComboBox_CACHEITEM IsNot Nothing Then
      If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) = False OrElse ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductIDComboBox_CACHEITEM = Nothing
        Return Nothing
      End If
    End If

    If DefaultStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
      If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(DefaultStockLocationIDComboBox_CACHEITEM.CacheItemID) = False OrElse DefaultStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        DefaultStockLocationIDComboBox_CACHEITEM = Nothing
        Return Nothing
      End If
    End If

    Return True
  End Function

End Module
End Namespace
