' Holds a single cache entry for the supplier selector grid, shared across the module. IsValid
' reports whether that entry can still be used. It clears the entry when the data layer no longer
' has it or when its expiry time has passed.
Option Explicit On
Option Strict On
Option Compare Binary

Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.DAL.Fields
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Supplier.Selector

Friend Module Grid_DATA

	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean

		'No CacheItem
		If CacheItem Is Nothing Then Return False

		'Invalid cache entry or expired CacheItem
		If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Now Then
			' The entry is cleared here, so later IsValid calls return False at the first check
			' without asking the data layer again.
			CacheItem = Nothing
			Return False
		End If

		Return True

	End Function

End Module

End Namespace
