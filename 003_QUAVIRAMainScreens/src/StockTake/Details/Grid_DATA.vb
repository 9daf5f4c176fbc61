Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace StockTake.Details
    ''' <summary>
    ''' Cache state for the stock take details main grid: its own item list plus the product and
    ''' stock location list caches.
    ''' </summary>
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem
        Public Property StockLocationID_CACHEITEM As CacheItem

        ''' <summary>
        ''' All three items must be present, still held by their data layer and unexpired, and they
        ''' are checked in the order written. The first failure clears only that item and returns
        ''' False, so an expired ProductID_CACHEITEM, for example, is dropped while
        ''' StockLocationID_CACHEITEM is left unchecked and kept.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.StocktakeItem_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            If ProductID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ProductID_CACHEITEM = Nothing
                Return False
            End If

            If StockLocationID_CACHEITEM Is Nothing Then Return False
            ' Checked against the StockLocation data layer, the same one the stock location list
            ' screen's grid cache uses.
            If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) Or StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                StockLocationID_CACHEITEM = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
