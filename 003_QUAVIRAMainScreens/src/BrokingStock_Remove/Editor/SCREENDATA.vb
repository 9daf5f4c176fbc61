' Holds the single current-stock cache row shared with DataBinder. IsValid clears it and returns
' False once its cache entry is gone or expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace BrokingStock_Remove.Editor
  Module SCREENDATA
    Public Property [CacheItem] As CacheItem
    Public Function IsValid() As Boolean
      If [CacheItem] Is Nothing Then
        Return False
      ElseIf Not RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists([CacheItem].CacheItemID) _
        Or [CacheItem].ExpiryDateTime <= Date.Now Then
        [CacheItem] = Nothing
        Return False
      End If
      Return True
    End Function
  End Module
End Namespace
