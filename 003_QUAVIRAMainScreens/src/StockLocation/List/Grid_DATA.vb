Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace StockLocation.List
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem
        Public Property LocationID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Both cache items must be present, still held by their data layer and unexpired. The
        ''' first failure clears only that item and returns, so an expired CacheItem, for example,
        ''' is dropped while LocationID_CACHEITEM is left unchecked and kept.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            ' An expiry equal to the current time already counts as expired.
            If Not RENNONOR.DataLayer.StockLocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            If LocationID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
