' Holds the supplier list grid's cache entry; IsValid returns False when it is unset, no longer in
' the data layer, or expired, clearing it in the last two cases.
Imports QUAVIRA.Common

Namespace Supplier.List

    Friend Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheExists(CacheItem.CacheItemID) Or Now >= CacheItem.ExpiryDateTime Then

                CacheItem = Nothing

                Return False
            End If


            Return True
        End Function

    End Module

End Namespace
