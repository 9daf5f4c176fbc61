' Stores one cache handle and answers whether it is still present and unexpired, setting it to
' Nothing when it is not.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module SalesOrderLine_DispatchGrid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Expiry at exactly Date.Now fails, and Or evaluates both sides.
        If Not RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
