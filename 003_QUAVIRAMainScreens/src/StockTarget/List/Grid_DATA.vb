' Keeps one shared cache item for the stock target list grid. IsValid reports whether it is set,
' still cached and unexpired.
Namespace StockTarget.List

Module Grid_DATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

	Public Function IsValid() As Boolean

		'************************************************************************
		'****                  Check grid data validity                      ****
		'************************************************************************

		If CacheItem Is Nothing Then
			Return False
		End If
		' A missing cache entry or an expiry at or before now clears the item, so later calls fail
		' fast.
		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheExists(CacheItem.CacheItemID) _
						OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
			CacheItem = Nothing
			Return False
		End If

		Return True

	End Function

End Module

End Namespace
