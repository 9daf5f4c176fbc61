' Holds the producer editor's current cache item as module-wide state. IsValid clears it and
' returns False when the data layer no longer has it cached or it has expired.
Option Explicit On
Option Strict On

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Producer.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem = Nothing

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' An expiry time equal to now counts as expired, because Compare returns 0.
        If Not RENNONOR.DataLayer.Producer.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
