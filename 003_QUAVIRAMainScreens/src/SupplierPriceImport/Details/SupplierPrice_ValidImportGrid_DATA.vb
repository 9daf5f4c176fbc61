' Holds one shared cache item for the valid-import grid. IsValid accepts the item only while its
' cache entry still exists and its expiry time is later than now; otherwise it clears the item.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SupplierPriceImport.Details
Friend Module SupplierPrice_ValidImportGrid_DATA

  Public Property CacheItem As CacheItem
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    If RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheExists(CacheItem.CacheItemID) = False _
      OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      ' Clearing the item means every later call returns False straight away.
      CacheItem = Nothing
      Return False
    Else
      Return True
    End If
  End Function
End Module
End Namespace
