' Clears the cached valid and invalid supplier price import results, so later reads of those silos
' find no cached items.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierPriceImport
Public Class CacheExpiry
  Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
    RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
  End Sub

End Class
End Namespace
