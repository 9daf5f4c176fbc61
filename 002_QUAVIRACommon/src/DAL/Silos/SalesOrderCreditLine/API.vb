Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SalesOrderCreditLine

Partial Public Class API

#Region " Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderCreditLine"

#End Region

#Region " Constructors "

  Public Sub New(appDbCredentials As AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " CacheExists "

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

#End Region

End Class

End Namespace
