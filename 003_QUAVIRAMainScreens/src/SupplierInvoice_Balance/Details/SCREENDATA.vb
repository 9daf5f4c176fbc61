' Shares one cache entry for the supplier invoice balance screen, which IsValid discards when the
' data layer lacks it or it has expired.
Namespace SupplierInvoice_Balance.Details

Module SCREENDATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function

End Module
End Namespace
