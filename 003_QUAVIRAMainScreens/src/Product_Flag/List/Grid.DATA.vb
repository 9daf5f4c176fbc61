' Keeps one shared cache handle for the product flag grid. IsValid reports whether that cache
' still exists and has not reached its expiry, and clears the handle when it has.
Imports QUAVIRA.Common.Helpers

Namespace Product_Flag.List

    Module Grid_DATA
        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.Product_FlagList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function
    End Module

End Namespace
