' Holds the editor's cache entries in module-level state shared across the screen, and reports
' whether they are still usable. Any entry that is missing from its data layer cache or past its
' expiry time is set to Nothing, so the next check fails at once.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine_StockReturn.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property ReturnStockLocationIDComboBox_CACHEITEM As CacheItem

	Public Function IsValid() As Boolean

		If CacheItem Is Nothing Then Return False

		If Not RENNONOR.DataLayer.PurchaseOrderLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

        ' The combo box entry is optional: Nothing passes, but a stale one fails validation and is
        ' cleared.
        If Not ReturnStockLocationIDComboBox_CACHEITEM Is Nothing Then
            If Not RENNONOR.DataLayer.StockLocation.CacheExists(ReturnStockLocationIDComboBox_CACHEITEM.CacheItemID) Or ReturnStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ReturnStockLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

		Return True

	End Function
End Module
End Namespace
