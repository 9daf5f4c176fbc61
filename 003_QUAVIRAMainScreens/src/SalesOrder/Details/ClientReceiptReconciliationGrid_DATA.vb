' Keeps one module-level cache handle and reports whether the data layer still holds it and it has
' not expired, clearing it otherwise.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module ClientReceiptReconciliationGrid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' An expiry equal to Date.Now counts as expired, and Or evaluates both tests.
        If Not RENNONOR.DataLayer.ClientReceiptReconciliation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
