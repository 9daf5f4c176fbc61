' Keeps one shared cache entry for the unallocated purchase order grid and checks whether it is
' still usable.
Namespace SupplierInvoice_Balance.Details

Module PurchaseOrder_UnallocatedGrid_DATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			' Clearing the entry makes later checks return False at the first test.
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function

End Module
End Namespace
