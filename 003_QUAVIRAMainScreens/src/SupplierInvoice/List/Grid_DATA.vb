' Tracks the cached supplier invoice grid data and reports whether it can still be used.
Imports CloudStreet.WinForms.Models
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SupplierInvoice.List

    Friend Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' An entry that the data layer no longer holds, or that is past its expiry, is
            ' cleared, so later calls return False at once.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
