' Holds the line grid's cache handle plus an optional product-list handle, and reports whether
' both are still usable, clearing whichever one fails.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module SalesOrderLineGrid_DATA
    Public Property CacheItem As CacheItem
    Public Property ProductID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not RENNONOR.DataLayer.SalesOrderLine_GridList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' Checked only after the main handle passes. A Nothing product handle is skipped, so the
        ' grid handle alone can validate.
        If ProductID_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Product_ByClientID.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
