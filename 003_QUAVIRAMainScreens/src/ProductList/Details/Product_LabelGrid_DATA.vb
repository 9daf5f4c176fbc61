' Holds the cache item for the product label grid. IsValid checks it against the Product_LabelList
' cache and clears it once that entry is gone or expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ProductList.Details

    Friend Module Product_LabelGrid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing = True Then
                Return False
            End If

            ' Both conditions are always evaluated, and an expiry that equals the current time
            ' fails.
            If RENNONOR.DataLayer.Product_LabelList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function


    End Module

End Namespace
