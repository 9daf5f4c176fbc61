' Keeps one shared cache item for the invalid import grid. IsValid reports it usable only while it
' is set, still found by the invalid-import CacheExists check, and not yet expired.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ProductPriceImport.Details
Module ProductPrice_InvalidImportGrid_DATA
	Public Property CacheItem() As Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheExists(ID:=CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
			' Clearing it means later calls stop at the Nothing check without querying the cache
			' again.
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

End Module
End Namespace
