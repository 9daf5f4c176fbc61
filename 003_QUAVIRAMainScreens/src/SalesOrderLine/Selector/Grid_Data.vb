Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SalesOrderLine.Selector
Module Grid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' A stale or missing cache entry is cleared to Nothing, so a later check fails at once until
    ''' the grid reloads.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' CacheItem valid when it exists (selectable from screen) and its expiry date has not expired 
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace
