' Keeps one shared cache entry for the adjustment editor. IsValid reports whether it can still be
' used, and clears it once the data layer no longer has it or its expiry time has passed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt_Adjustment.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.ClientReceipt.CacheExists(CacheItem.CacheItemID) Or
       CacheItem.ExpiryDateTime <= DateTime.Now() Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
