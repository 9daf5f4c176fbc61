' Keeps the cache items for the dispatch list grid and its order-line child grid. IsValid reports
' whether both can still be used, and clears whichever one is gone from its list cache or has
' expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace SalesOrder_Dispatch.List
    Module Grid_DATA
        Property CacheItem As CacheItem
        Property ChildCacheItem As CacheItem

        Public Function IsValid() As Boolean
            'Test standard grid cache first

            If CacheItem Is Nothing Then Return False

            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            'Then test child grid cache

            If ChildCacheItem IsNot Nothing Then
                ' An unset child item does not fail validation; only one that is set but gone or
                ' expired does.
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheExists(ChildCacheItem.CacheItemID) Or (ChildCacheItem.ExpiryDateTime <= Date.Now) Then
                    ChildCacheItem = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
