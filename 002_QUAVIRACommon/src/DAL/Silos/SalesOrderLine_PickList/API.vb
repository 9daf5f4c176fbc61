' Serves the sales order pick list for one optional SalesOrderID through an in-memory cache of
' CacheItem results. Each Get call first drops expired items from CacheItemList, then reuses the
' matching item with the latest expiry. Only when nothing matches does it run
' usp_GetSalesOrderLine_PickList, trim the rows to the configured maximum, add the result to the
' cache and record the outcome through Finalise. The RENNONOR hooks for the hourglass and the
' max-rows handler are invoked around this work.
Option Explicit On

Imports QUAVIRA.Common.DAL.ComBridge
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_PickList
Public Class API

    ''' <summary>
    ''' Used only to open the connection on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_PickList"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        ' A default BlockingCollection is backed by a ConcurrentQueue, so items taken and re-added
        ' during the expiry purge go to the back in FIFO order.
        CacheItemList = New BlockingCollection(Of CacheItem)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
      Optional SalesOrderID As Integer? = Nothing
        ) As CacheItem

        ' ========================================================================
        ' get item from cache object
        ' ========================================================================
        Dim item As New CacheItem(SalesOrderID)
        item.ProcName = "usp_GetSalesOrderLine_PickList"
        item.RootName = "SalesOrderLine_PickList"
        item.RootDisplayName = "SalesOrderLine_PickList"

        ' ========================================================================
        ' get item from cache object - START
        ' ========================================================================
        Dim webUserName As String = Nothing

        ' check cache everytime a cached item is requested, remove any expired item(s)
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Takes and re-adds Count items, so each item present at the start is visited once; an
            ' item whose ExpiryDateTime is not after now is not put back, which removes it from
            ' the cache.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Ordered by latest expiry first, so when several cached items pass ExactMatch for
            ' this SalesOrderID, the one that expires last is used.
            For Each cacheItem As CacheItem In (CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime))
                If cacheItem.IsMaxRows Then
                    If ExactMatch(cacheItem.SalesOrderID, SalesOrderID) Then
                        item = cacheItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cacheItem.SalesOrderID, SalesOrderID) Then
                        item = cacheItem
                        Exit For
                    End If
                End If
            Next

            ' Items enter the cache only after their MasterData is set, so Nothing here means no
            ' cached item matched and item is still the new request item.
            If item.MasterData Is Nothing Then
                ' ========================================================================
                ' get item from database - START
                ' ========================================================================
                item.CacheItemID = Date.Now.Ticks

                ' Timeout, expiry and row limit are looked up for this procedure each time a
                ' result is loaded from the database.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PickList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PickList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_PickList)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter()
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ' Keeps a parameter list on the item, while the command gets its own freshly built
                ' list, since one SqlParameter cannot belong to two parameter collections.
                item.Parameters = item.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception, so the generic Catch records it through
                    ' Finalise like any other failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand() With {
                  .Connection = conn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = item.QueryTimeout,
                  .CommandText = item.ProcName
                }

                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' trim to max rows
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        ' Example: MaxRows 500 with 620 rows keeps the first 500 and sets
                        ' IsMaxRows. When MaxRows is 0 or less, any rows trip the check, and Clone
                        ' gives an empty table with the same columns, because CopyToDataTable
                        ' throws when Take leaves it nothing to copy.
                        dt = If(CInt(item.MaxRows) > 0, dt.AsEnumerable.Take(CInt(item.MaxRows)).CopyToDataTable, dt.Clone())
                    End If
                    item.MasterData = dt

                    ' add item to cache
                    Me.CacheItemList.Add(item)

                    ' The item is already in the cache when Finalise runs with the start ticks
                    ' taken before the query.
                    item.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments; neither path
                    ' rethrows, so the caller learns of a failure only from the returned item.
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    item.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' ========================================================================
                ' get item from database - END
                ' ========================================================================

                If Not item.Success Then
                    ' return unsuccessful item
                    Return item
                End If

            End If

            ' run maxrows handler if exists
            If item.IsMaxRows Then
                ' Runs for cache hits as well, so the handler fires each time a trimmed result is
                ' served.
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

        Finally
            ' Runs on every exit, including cache hits and the early return of a failed item, so
            ' the hide hook is invoked even when the show hook was not.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        ' return item
        Return item

        ' ========================================================================
        ' get item from cache object - END
        ' ========================================================================

    End Function

End Class
End Namespace
