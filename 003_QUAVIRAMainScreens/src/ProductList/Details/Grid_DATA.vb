' Holds the cache item for the product list grid. IsValid reports whether that item can still be
' used and clears it when the cache entry is gone or expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ProductList.Details

    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing = True Then
                Return False
            End If

            ' Or evaluates both sides, and an expiry equal to the current time already counts as
            ' expired.
            If RENNONOR.DataLayer.Product_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function


    End Module

End Namespace
