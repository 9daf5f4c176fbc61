Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SupplierPriceImport
Partial Public Class API
  ''' <summary>
  ''' Holds the connection details and cache for the price-import silo. Save is defined in the
  ''' partial file.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials


  Friend Property CacheItemList() As BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
  Friend Property CacheName() As String

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return (From item In Me.CacheItemList Where item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    MyBase.New()

    Me.CacheItemList = New BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)()

    Me.CacheName = "SupplierPriceImport"

    _appDbCredentials = appDbCredentials

  End Sub

End Class
End Namespace
