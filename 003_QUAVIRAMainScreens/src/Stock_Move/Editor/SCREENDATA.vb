' Module-level cache items shared by every stock-move editor: the loaded current-stock row and the
' destination-combo data. IsValid reports whether both can still be used.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Stock_Move.Editor
Module SCREENDATA

	Property CacheItem As CacheItem

#Region "Combo Datasets"
	Property ToStockLocationIDComboBox_CACHEITEM As CacheItem
#End Region

	Public Function IsValid() As Boolean

		If CacheItem Is Nothing Then Return False

        ' A missing cache entry or an expiry at or before now clears that item and returns False;
        ' a combo item that is Nothing does not fail the check.
        If Not DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        If ToStockLocationIDComboBox_CACHEITEM IsNot Nothing Then
            If Not DataLayer.StockLocation.CacheExists(ToStockLocationIDComboBox_CACHEITEM.CacheItemID) Or ToStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ToStockLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace
