Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.BondedStockSummary

  Partial Public Class API

    ''' <summary>
    ''' Holds every cached summary for this API. Entries leave it only when they expire or when a
    ''' stock move clears it.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedStockSummary"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
