' Tracks the grid's cached duty-paid location stock entry; IsValid returns True only if an entry
' is stored, still exists in that cache and expires later than now, clearing a stale entry.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Stock_Location.List

    Friend Module Grid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing
                    Return False
                End If
            End If
            Return True
        End Function
    End Module

End Namespace
