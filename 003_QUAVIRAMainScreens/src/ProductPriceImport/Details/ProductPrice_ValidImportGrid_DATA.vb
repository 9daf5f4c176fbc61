' Keeps one shared cache item for the valid import grid. IsValid reports it usable only while it
' is set, still found by the valid-import CacheExists check, and not yet expired.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ProductPriceImport.Details
Module ProductPrice_ValidImportGrid_DATA
	Public Property CacheItem() As Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheExists(ID:=CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
			' An expiry equal to now already counts as stale, and the cleared item makes later
			' calls return False straight away.
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

End Module
End Namespace
