' Returns RemoteServerType data from an in-memory cache of CacheItem objects, running the stored
' procedure only when no unexpired item is held. Get first drops expired items from CacheItemList,
' then reuses the item with the latest expiry. Otherwise it builds a new item with timeout, expiry
' and row limit from RENNONOR.DataLayer, fills a DataTable, trims it to MaxRows, caches it and
' finalises it. HideDALHourGlass runs on every call, but ShowDALHourGlass runs only when loading.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Data
Imports System.Linq

Namespace DAL.Silos.RemoteServerType
Public Class API

#Region "Variables - Class Fields"

    ''' <summary>
    ''' Set once by the constructor and used to open the connection on every cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A BlockingCollection, so TryTake and Add can be used while other threads read it; the purge
    ''' loop removes and re-adds items, which changes their order.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "RemoteServerType"

#End Region

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As System.Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get

    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        Me._appDbCredentials = appDbCredentials
    End Sub

#Region "General Methods"


    Public Function [Get]() As CacheItem


        ' A fresh item has no MasterData, and that Nothing is what later marks a cache miss.
        Dim CurrentCacheItem As New CacheItem


        CurrentCacheItem.ProcName = "usp_System_GetRemoteServerType"
        CurrentCacheItem.RootName = "RemoteServerType"
        CurrentCacheItem.RootDisplayName = "RemoteServerType"


        ' Stays Nothing and is passed as is to every Finalise call.
        Dim webUserName As String = Nothing

        ' update the last activity datetime to now so no timeout
        RENNONOR.LastActivityDateTime = System.DateTime.Now

        Try

            ' REMOVE EXPIRED CACHE ITEMS
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each of the items present at the start is taken
                ' once; with three items of which one has expired, two are added back.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Only the first item in latest-expiry order is kept; an empty list leaves the fresh
            ' item in place.
            For Each previousCacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                CurrentCacheItem = previousCacheItem
                Exit For
            Next

            ' Every cached item got MasterData before it was added, so Nothing here means nothing
            ' was reused.
            If CurrentCacheItem.MasterData Is Nothing Then

                ' Current ticks serve as the ID that CacheExists matches against.
                CurrentCacheItem.CacheItemID = System.DateTime.Now.Ticks
                CurrentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
                CurrentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
                CurrentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = System.DateTime.Now.Ticks

                ' SQL Server         
                CurrentCacheItem.Parameters = CurrentCacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception, which the general catch below
                    ' passes to Finalise.
                    If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                        Throw New System.Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                         .CommandType = CommandType.StoredProcedure,
                                         .CommandTimeout = CurrentCacheItem.QueryTimeout, .CommandText = CurrentCacheItem.ProcName}

                    ' SQLParameters builds a new list on each read, so these are separate objects
                    ' from those stored in Parameters.
                    cmd.Parameters.AddRange(CurrentCacheItem.SQLParameters.ToArray())
                    adapter.SelectCommand = cmd
                    ' Suspends notifications and constraint checks while Fill loads rows, and
                    ' EndLoadData restores them.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim rowcount As Integer = dt.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows, the first 500 are kept and
                    ' IsMaxRows is set. With MaxRows 0 and any rows, an empty table with the
                    ' same columns is kept.
                    If rowcount > CurrentCacheItem.MaxRows Then
                        CurrentCacheItem.IsMaxRows = True
                        dt = If(CurrentCacheItem.MaxRows > 0, dt.AsEnumerable().Take(CurrentCacheItem.MaxRows).CopyToDataTable(), dt.Clone())
                    End If

                    CurrentCacheItem.MasterData = dt

                    ' If the cache was successful, add to the cacheitemlist
                    CacheItemList.Add(CurrentCacheItem)
                    ' Reached only after Fill and trimming succeed, so failed loads are never
                    ' cached.
                    CurrentCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in the fifth Finalise argument and other errors in the fourth.
                    CurrentCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As System.Exception
                    CurrentCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on both success and failure, so the connection and adapter are released
                    ' either way.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns at once and skips the max-rows handler; the outer Finally
                ' still hides the hourglass.
                If CurrentCacheItem.Success = False Then
                    Return CurrentCacheItem
                End If

            End If

            ' This also fires for a reused item that was truncated when it was first loaded.
            If CurrentCacheItem.IsMaxRows = True Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(CurrentCacheItem)
            End If

            Return CurrentCacheItem
        Finally
            ' Runs on every return, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

#End Region

End Class
End Namespace
