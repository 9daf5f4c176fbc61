' Reports whether the cached broking stock movement data for the grid is still usable, and drops
' the stored entry otherwise so callers must reload it.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace BrokingStock.List

    Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            ' An expiry equal to the current time already counts as stale.
            If CacheItem Is Nothing OrElse Not DataLayer.Movement_BrokingStock.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module

End Namespace
