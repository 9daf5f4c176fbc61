Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BrokingBondedStock.Editor
  ''' <summary>
  ''' Module-level cache references for the editor: the record itself plus the lists behind its
  ''' location and product combos.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    ''' <summary>
    ''' The combo cache entries are not examined by IsValid, which checks only CacheItem.
    ''' </summary>
    Public Property LocationIDComboBox_CACHEITEM As CacheItem
    Public Property ProductIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      ' A missing cache or an expiry at or before now clears CacheItem, so the next call returns
      ' False at the Nothing check.
      If Not RENNONOR.DataLayer.BrokingBondedStock.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module
End Namespace
