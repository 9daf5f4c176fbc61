' Keeps one shared cache item, usable only while the data layer still has it and its expiry lies
' after now.
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace Product.Selector

    Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not DataLayer.Product_Search.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                ' A failed check also discards the entry, so later calls return False immediately
                ' without querying the data layer.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
