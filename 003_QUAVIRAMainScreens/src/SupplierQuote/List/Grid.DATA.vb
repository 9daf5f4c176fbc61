' Reports whether the cached supplier-quote grid data is usable, clearing the shared entry once
' its expiry is at or before now or the data layer no longer holds its ID.
Namespace SupplierQuote.List

    Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheExists(CacheItem.CacheItemID) = False OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
