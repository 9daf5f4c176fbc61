' Keeps module-wide cache entries for the invoice summary screen and its CommType combo box.
' IsValid checks both entries and clears any that has gone stale.
Imports CloudStreet.WinForms.Interfaces

Imports DAL = QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ClientInvoiceSummary_Process.Editor

Module SCREENDATA

	Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

	Property CommTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid As Boolean

		' No main cache entry at all counts as invalid.
		If CacheItem Is Nothing Then Return False

		' A main entry whose cache no longer exists, or whose expiry has passed, is cleared so it
		' is not reused.
		If Not Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheExists(CacheItem.CacheItemID) OrElse (CacheItem.ExpiryDateTime <= Date.Now) Then
			CacheItem = Nothing
			Return False
		End If

		' The combo entry is optional: Nothing passes, but a stale one is cleared and fails.
		If CommTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheExists(CommTypeIDComboBox_CACHEITEM.CacheItemID) OrElse (CommTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
			CommTypeIDComboBox_CACHEITEM = Nothing
			Return False
		End If

		Return True

	End Function

End Module

End Namespace
