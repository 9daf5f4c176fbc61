' Decides whether the grid's cached data can be reused. The main cache item is mandatory, while
' the selling-client and product lookup items are checked only when set. The checks run in order:
' main, then client, then product. Any item that has vanished from its cache or expired is
' cleared, and IsValid returns False at once.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace BrokingClientPrice.List

Module Grid_DATA
    
    'Local data, for now must be a 1 row datatable at the most 
    Public Property CacheItem As CacheItem
    Public Property SellingClientID_CACHEITEM As CacheItem
    Public Property ProductID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
            
        If RENNONOR.DataLayer.BrokingClientPrice.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If  
                
        ' Unlike the main item, a Nothing lookup item is treated as not needed, so it never fails
        ' validation.
        If SellingClientID_CACHEITEM IsNot Nothing Then
            If RENNONOR.DataLayer.Client_SimpleList.CacheExists(SellingClientID_CACHEITEM.CacheItemID) = False Or SellingClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SellingClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ProductID_CACHEITEM IsNot Nothing Then
            If RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) = False Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If
        End If
            
        Return True
            
    End Function

End Module

End Namespace
