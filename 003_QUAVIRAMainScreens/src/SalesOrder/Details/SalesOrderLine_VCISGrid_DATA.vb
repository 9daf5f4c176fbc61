' Keeps a lone cache handle and reports whether it is still cached and in date, discarding it once
' either check fails.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.Details
Module SalesOrderLine_VCISGrid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or evaluates both conditions, and expiry equal to now counts as expired.
        If Not RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
