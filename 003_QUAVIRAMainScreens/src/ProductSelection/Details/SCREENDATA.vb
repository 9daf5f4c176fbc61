Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ProductSelection.Details
Module SCREENDATA

    ''' <summary>
    ''' The product selection record the screen shows.
    ''' </summary>
    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' An entry is stale when the data layer no longer holds its cache ID or its expiry is at or
    ''' before now. A stale entry is cleared, so later calls return False straight away.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides, so CacheExists is called even when the expiry has already
        ' passed.
        If Not DataLayer.ProductSelection.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module

Module Grid_DATA

    ''' <summary>
    ''' The products held in the selection, and the product list of the grid's product combo.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property ProductID_CACHEITEM As CacheItem

    ''' <summary>
    ''' The selection cache is checked first, and if it fails, ProductID_CACHEITEM is left
    ''' untouched. An unset product list cache still allows True, while a missing or expired one is
    ''' cleared and gives False.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not DataLayer.ProductSelectionItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If ProductID_CACHEITEM IsNot Nothing Then
            If Not DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
