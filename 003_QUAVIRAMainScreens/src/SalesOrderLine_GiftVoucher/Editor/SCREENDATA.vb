' Holds a module-wide cache entry; IsValid is True only while the data layer still has that entry
' and it has not expired, and otherwise clears it.
#Region " Module SCREENDATA "

Namespace SalesOrderLine_GiftVoucher.Editor

Friend Module SCREENDATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module

End Namespace

#End Region
