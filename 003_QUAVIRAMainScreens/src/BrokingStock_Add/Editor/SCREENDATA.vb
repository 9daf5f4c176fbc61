' Holds the cache entries behind the broking stock editor and its three drop-down lists for the
' whole process, since module members are shared, and tells whether they can still be used.
Imports QUAVIRA.Common.DAL.Framework
Imports DAL = QUAVIRA.Common.Helpers.RENNONOR.DataLayer


Namespace BrokingStock_Add.Editor
  Module SCREENDATA
    Property CacheItem As CacheItem
    Property LocationIDComboBox_CACHEITEM As CacheItem
    Property ProductIDComboBox_CACHEITEM As CacheItem
    Property StockLocationIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      ' The main entry is required. If it is missing, no longer in the cache, or expired, it is
      ' cleared and the check fails; an expiry time equal to now already counts as expired.
      If Not Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      ' List entries are optional and pass when Nothing. A stale one is cleared and the function
      ' returns at once, so later entries go unchecked: a stale location list leaves the product
      ' entry untouched in that call.
      If (LocationIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
        LocationIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      If (ProductIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
        ProductIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      If (StockLocationIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationIDComboBox_CACHEITEM.CacheItemID) Or StockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
        StockLocationIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      Return True
    End Function

  End Module
End Namespace
