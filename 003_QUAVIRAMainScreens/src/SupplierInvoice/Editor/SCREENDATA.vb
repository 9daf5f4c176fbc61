' Shares one cached supplier-invoice item across the editor module. IsValid returns True only when
' an item is set, the data layer still reports it in the cache, and its expiry is still in the
' future. Otherwise it clears the stored item and returns False.
Imports QUAVIRA.Common.Helpers

Namespace SupplierInvoice.Editor
    Friend Module SCREENDATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

    End Module
End Namespace
