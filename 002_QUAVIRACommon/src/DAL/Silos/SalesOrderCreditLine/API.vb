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
      ' True only when exactly one cached entry carries this id; no match, or two entries sharing
      ' the id, both give False.
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

End Class

End Namespace
