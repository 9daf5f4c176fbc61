' Keeps one cache item and counts it valid only while it is set, still exists in the data layer
' and has not yet expired; a stale item is cleared.
Imports QUAVIRA.Common.Helpers

Namespace ErrorLog.Editor
Friend Module SCREENDATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    If Not RENNONOR.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function

End Module
End Namespace
