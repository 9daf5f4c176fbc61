' Keeps one cache item for the whole module and checks whether it can still be used.
Option Explicit On
Option Infer Off
Option Strict On

Imports QUAVIRA.Common.Helpers

Namespace Title.List
  Module Grid_DATA

#Region "Properties"

    Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then
        Return False
      End If

      ' If the cache is gone from the data layer or has expired, the item is cleared, so later
      ' calls return False right away.
      If Not RENNONOR.DataLayer.Title.CacheExists(CacheItem.CacheItemID) Or Not CacheItem.ExpiryDateTime > Date.Now Then '20646 "Or Not .ExpiryDateTime"
        CacheItem = Nothing
        Return False
      End If

      Return True

    End Function

#End Region

  End Module
End Namespace
