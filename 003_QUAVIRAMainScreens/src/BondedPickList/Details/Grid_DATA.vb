Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BondedPickList.Details
  ''' <summary>
  ''' Holds the cache handle for the grid's item list, shared at module level by every caller.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Returns False when no item is held. It also returns False and clears the item when the data
    ''' layer no longer has it or its expiry time has been reached. After clearing, every later call
    ''' returns False until a new item is assigned.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not RENNONOR.DataLayer.BondedPickListItem_List.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module
End Namespace
