' Keeps module-wide cache items for the location editor, one for the record and one per lookup
' combo box; IsValid checks them in turn and clears the first stale one, so callers can reload it.
Imports QUAVIRA.Common.DAL.Framework

Namespace Location.Editor

Friend Module SCREENDATA

  Public Property CacheItem() As CacheItem

  Public Property LocationTypeIDComboBox_CACHEITEM() As CacheItem
  Public Property RemoteServerIDComboBox_CACHEITEM() As CacheItem
  Public Property DefaultStockLocationIDComboBox_CACHEITEM() As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    ' An item is stale if the data layer no longer holds its ID or its expiry has been reached; an
    ' expiry equal to Date.Now already counts as stale.
    If Not Common.Helpers.RENNONOR.DataLayer.Location.CacheExists(CacheItem.CacheItemID) _
      Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    ' A combo box item that is Nothing is skipped rather than treated as invalid.
    If LocationTypeIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.LocationType.CacheExists(LocationTypeIDComboBox_CACHEITEM.CacheItemID) _
        Or LocationTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        LocationTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    If RemoteServerIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.RemoteServer.CacheExists(RemoteServerIDComboBox_CACHEITEM.CacheItemID) _
        Or RemoteServerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        RemoteServerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    If DefaultStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(DefaultStockLocationIDComboBox_CACHEITEM.CacheItemID) _
        Or DefaultStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        DefaultStockLocationIDComboBox_CACHEITEM = Nothing
        ' Checking stops at the first stale item, so any items after it stay set until a later
        ' call.
        Return False
      End If
    End If
    Return True
  End Function
End Module

End Namespace
