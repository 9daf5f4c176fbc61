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
        ' Exactly one match is required, so an ID shared by two items reports False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
