Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Net.Cache

Namespace DAL.Silos.Address_SalesOrderInvoiceList

  Partial Public Class API

#Region "Declarations"

#End Region

#Region "Properties"

#Region "Cache Relevant"

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' This silo's cached results. Get adds fresh loads and takes out expired ones.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address_SalesOrderInvoiceList"
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#End Region

#Region "Constructors"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials

    End Sub

#End Region

  End Class

End Namespace
