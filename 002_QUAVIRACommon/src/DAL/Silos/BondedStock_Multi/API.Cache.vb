Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStock_Multi

  Partial Public Class API

    ''' <summary>
    ''' Typed as the base Framework.CacheItem; Execute itself never adds to this list.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "BondedStock_Multi"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class

End Namespace
