' Keeps the editor's two cache handles in module-wide state and reports whether the cached data
' they point to is still usable.
Imports QUAVIRA.Common.Helpers.RENNONOR


Namespace SalesOrderLine_Bonded.Editor
Module SCREENDATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
	Public Property ProductIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	Function IsValid() As Boolean
		If CacheItem Is Nothing Then
			Return False
		End If
		' A missing or expired entry is cleared, so later calls fail early until a new item is
		' assigned.
		If Not DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		' The product list cache is optional: Nothing passes, but a missing or expired one is
		' cleared and fails the check.
		If ProductIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Product_BySalesOrder.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) OrElse ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
			ProductIDComboBox_CACHEITEM = Nothing
			Return False
		End If

		Return True
	End Function

End Module
End Namespace
