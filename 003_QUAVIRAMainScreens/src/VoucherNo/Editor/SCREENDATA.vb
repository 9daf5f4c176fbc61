' Holds the voucher record shared by the editor's data binder and checks whether it can still be
' used.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace VoucherNo.Editor

	Module SCREENDATA

		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False
			' An item that is gone from the data layer's cache or past its expiry time is dropped,
			' so later checks return False at once.
			If Not RENNONOR.DataLayer.VoucherNo.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If

		End Function

	End Module

End Namespace
