' Keeps one shared address cache entry for the editor, and discards it once the backing cache is
' gone or its expiry time has passed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer


Namespace Address.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or evaluates both sides, and an item whose expiry equals the current time counts as
        ' expired.
        If Not Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing
            Return False

        End If

        Return True

    End Function

End Module
End Namespace
