' Holds the cache entry for the client receipt grid. IsValid returns False when no entry is set.
' When the data layer lacks that cache or its expiry has been reached, it clears the entry and
' returns False.
Option Strict On
Option Explicit On

Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt.List
  Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      End If

      If Not RENNONOR.DataLayer.ClientReceipt.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function

  End Module
End Namespace
