' Holds module-wide cache items for the dispatch editor; IsValid reports whether they can still be
' used and clears any entry that has expired or is no longer in its data layer cache.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_Dispatch.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now() Then
                CacheItem = Nothing
                Return False
            End If

            ' A missing combo box cache item passes the check; only one that exists but is expired
            ' or gone from the stock location cache fails it.
            If Not DefaultDispatchStockLocationIDComboBox_CACHEITEM Is Nothing Then
                If Not RENNONOR.DataLayer.StockLocation.CacheExists(DefaultDispatchStockLocationIDComboBox_CACHEITEM.CacheItemID) OrElse DefaultDispatchStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    DefaultDispatchStockLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

        Public Property DefaultDispatchStockLocationIDComboBox_CACHEITEM As CacheItem
    End Module

End Namespace
