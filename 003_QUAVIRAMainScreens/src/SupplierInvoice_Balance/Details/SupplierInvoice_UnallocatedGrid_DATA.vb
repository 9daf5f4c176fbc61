' Shares one cache entry for the unallocated supplier invoice grid.
Namespace SupplierInvoice_Balance.Details

Module SupplierInvoice_UnallocatedGrid_DATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		' Or evaluates both sides, so CacheExists runs even when the entry has expired, and an
		' expiry equal to now counts as stale.
		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Unallocated.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function

End Module
End Namespace
