Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder_StockReturn.List
Module Grid_DATA

    ''' <summary>
    ''' Gets or sets the cache item for the grid.
    ''' </summary>
    Public Property CacheItem As CacheItem

    ''' <summary>The cache item of the grid's child rows.</summary>
    Public Property ChildCacheItem As CacheItem

    ''' <summary>
    ''' Checks if the cache is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not DataLayer.PurchaseOrder_StockReturnList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If ChildCacheItem Is Nothing OrElse (Not DataLayer.PurchaseOrderLine_StockReturnList.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now) Then
            ChildCacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
