' Tells whether the grid's cached client invoice summary data, and its child sales order list
' cache if one is set, are still held by the data layer and unexpired. A missing parent fails, but
' a missing child passes. A stale item of either kind is cleared before the method returns False,
' and an expiry equal to now already counts as stale.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base.DataBinding
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Utils
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Session

Namespace ClientInvoiceSummary.Details
Module Grid_DATA

	Public Property CacheItem As CacheItem
	Public Property ChildCacheItem As CacheItem

	Public Function IsValid() As Boolean

		If CacheItem Is Nothing Then Return False

		If Not RENNONOR.DataLayer.ClientInvoiceSummary.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		'Child
		If ChildCacheItem IsNot Nothing Then
			If Not RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
				ChildCacheItem = Nothing
				Return False
			End If
		End If

		Return True

	End Function

End Module
End Namespace
