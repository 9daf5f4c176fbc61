Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientPrice.Editor
  ''' <summary>
  ''' Module members are shared, so one CacheItem serves every open instance of this screen.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem() As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then
        Return False
      End If

      'If something is in the cache, use it
      Dim bCache As Boolean = DataLayer.ClientPrice.CacheExists(CacheItem.CacheItemID)
      ' Compared to local time. An item expiring at exactly this moment already counts as expired.
      Dim bExpired As Boolean = CacheItem.ExpiryDateTime <= DateTime.Now

      If Not bCache Or bExpired Then
        'Data is no longer in the cache (or is expired)
        CacheItem = Nothing
        Return False
      End If

      Return True

    End Function


  End Module
End Namespace
