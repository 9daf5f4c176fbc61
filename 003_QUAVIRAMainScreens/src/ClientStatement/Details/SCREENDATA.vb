' Holds the screen's main cache item and an optional cache item for the location combo box, shared
' across the module. IsValid requires the main item to exist and still be live. The combo item may
' be Nothing, but if it is set it must also be live. A stale item is cleared before False is
' returned.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientStatement.Details
Friend Module SCREENDATA
  Public Property CacheItem As CacheItem

  Public Property LocationIDComboBox_CACHEITEM As CacheItem

  ''' <summary> Validates the SCREENDATA. </summary>
  ''' <returns> True if valid </returns>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    If Not DataLayer.ClientStatement.CacheExists(CacheItem.CacheItemID) _
      OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If


    ' A combo box cache that was never set does not fail validation; only a stale one does.
    If LocationIDComboBox_CACHEITEM IsNot Nothing Then
      If Not DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) _
        OrElse LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        LocationIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function

End Module
End Namespace
