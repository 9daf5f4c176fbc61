' Keeps one shared cache handle for the grid's discontinuation-stock movement data and reports
' whether that cached data is still usable.
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Stock_Discontinuation.List
    Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' False when the handle is unset, unknown to Movement_DiscontinuationStock's cache, or at
        ''' or past expiry; only the latter two cases clear it.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                'something is wrong with the cache so reset everything
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module
End Namespace
