' Holds the grid's cache entry and reports whether it still exists and is unexpired, clearing it
' once stale.
Imports QUAVIRA.Common.DAL.Framework

Namespace SupplierInvoice_Balance.List
    Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' An expiry exactly equal to now counts as stale, since Compare returns 0.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
