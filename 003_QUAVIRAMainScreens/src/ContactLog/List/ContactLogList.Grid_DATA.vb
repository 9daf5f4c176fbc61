' Holds the single cache item behind the contact log list grid. IsValid reports whether it still
' exists in the contact log list cache and has not expired, and discards it otherwise.
Imports QUAVIRA.Common.Helpers

Namespace ContactLog.List

    Friend Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.ContactLog_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
