' Keeps module-wide cache entries for the editor's data and for its three combo lists, shared
' across the assembly. IsValid reports whether those entries can still be used.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SupplierPrice.Editor
Friend Module SCREENDATA
  Public Property CacheItem As CacheItem
  Public Property StockTypeIDComboBox_CACHEITEM As CacheItem
  Public Property SupplierIDComboBox_CACHEITEM As CacheItem
  Public Property SupplierQuoteIDComboBox_CACHEITEM As CacheItem

  ''' <summary>
  ''' Checks the main entry first, then stock type, supplier and supplier quote. The main entry is
  ''' required, and a combo entry that is Nothing is skipped. At the first stale entry it clears
  ''' only that property and returns False, leaving later entries unchecked. An entry is stale when
  ''' the data layer no longer has its ID, or when its expiry is at or before now. Or, unlike
  ''' OrElse, evaluates both tests.
  ''' </summary>
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    If Not RENNONOR.DataLayer.SupplierPrice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
      CacheItem = Nothing
      Return False
    End If
    If StockTypeIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.StockType.CacheExists(StockTypeIDComboBox_CACHEITEM.CacheItemID) Or StockTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        StockTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    If SupplierIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierIDComboBox_CACHEITEM.CacheItemID) Or SupplierIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        SupplierIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    If SupplierQuoteIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.SupplierQuote.CacheExists(SupplierQuoteIDComboBox_CACHEITEM.CacheItemID) Or SupplierQuoteIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        SupplierQuoteIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If
    Return True
  End Function
End Module
End Namespace
