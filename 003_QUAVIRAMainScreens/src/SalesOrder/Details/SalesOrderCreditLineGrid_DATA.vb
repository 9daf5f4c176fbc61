' Holds a single cache handle and tells whether it still exists in the data layer and is
' unexpired, dropping it when either test fails.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module SalesOrderCreditLineGrid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or runs both tests, and an expiry exactly at Date.Now already fails.
        If Not RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
