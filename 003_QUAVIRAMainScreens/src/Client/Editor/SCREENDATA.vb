Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Namespace Client.Editor
Friend Module SCREENDATA
  Public Property CacheItem As CacheItem
  Public Property TitleIDComboBox_CACHEITEM As CacheItem

  ''' <summary>
  ''' Determines if a cached item is held, and then also validates that the DB cache exists and has not expired yet.
  ''' </summary>
  Public Function IsValid() As Boolean
    'Do we even have a cached item.
    If CacheItem Is Nothing Then
      Return False

    'Make sure our cache data really exists in the DB, and it is not stale.
    ElseIf (Not RENNONOR.DataLayer.Client.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= Date.Now) Then
      'The cache actually doesn't exist, or it is stale so put this as invalid.
      CacheItem = Nothing
      Return False

    ElseIf TitleIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not RENNONOR.DataLayer.Title.CacheExists(TitleIDComboBox_CACHEITEM.CacheItemID)) OrElse (TitleIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
      ' The client cache stays held, so the next call returns True unless the title cache is
      ' loaded again.
      TitleIDComboBox_CACHEITEM = Nothing
      Return False
    Else
      Return True
    End If
  End Function

End Module
End Namespace
