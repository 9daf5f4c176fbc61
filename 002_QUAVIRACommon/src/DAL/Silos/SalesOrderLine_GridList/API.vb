' Serves the sales order line grid list for one sales order from an in-memory cache and runs the
' stored procedure only on a miss. Get drops expired items and looks for a cached item with the
' same SalesOrderID. If none is found, it opens a connection with the constructor's credentials,
' fills a DataTable, caps it at the configured row limit and caches it. Each load is stamped with
' a CacheItemID that the default CacheExists property looks up, and the hourglass and max-rows
' callbacks on RENNONOR are invoked when set.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework

' <to-document>

Namespace DAL.Silos.SalesOrderLine_GridList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_GridList"

    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim result As CacheItem = New CacheItem(SalesOrderID)
        result.ProcName = "usp_GetSalesOrderLine_GridList"
        result.RootName = "SalesOrderLine_GridList"
        result.RootDisplayName = "SalesOrderLine_GridList"

        Dim webUserName As String = Nothing

            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Expire any old cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Count is read once when the loop starts, so each item present at that point
                    ' is taken once. It goes back in only if its expiry is still later than now,
                    ' so an item whose ExpiryDateTime equals or precedes now is dropped. Because
                    ' the collection keeps first-in first-out order by default, re-added items
                    ' queue behind the ones not yet checked.
                    If CacheItemList.TryTake(taken) AndAlso DateTime.Compare(taken.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(taken)
                Next

                ' Check for match
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Both branches accept an item only when ExactMatch passes for its
                    ' SalesOrderID and the requested one. The result is therefore the matching
                    ' item with the latest expiry, whether or not it was capped.
                    If cachedItem.IsMaxRows Then
                        ' This is the max rows version, so we'll only return it if the parameter matches
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' Return any match
                        If Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            Continue For
                        End If
                        result = cachedItem
                        Exit For
                    End If
                Next

                ' Load if cache miss
                If result.MasterData Is Nothing Then
                    ' Reached when no cached item was taken. The load time in ticks becomes the ID
                    ' that CacheExists looks up, and the timeout, expiry minutes and row cap come
                    ' from the data layer settings for usp_GetSalesOrderLine_GridList.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_GridList)
                    result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_GridList)
                    result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_GridList)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        If QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open is turned into an exception so that it goes through
                            ' the general catch below and reaches Finalise like any other error.
                            Throw New Exception(conn.ConnectionError)
                        Else
                            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn _
                                        , .CommandType = CommandType.StoredProcedure _
                                        , .CommandTimeout = result.QueryTimeout _
                                        , .CommandText = result.ProcName _
                                    }
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()
                            ' Check Max Rows
                            Dim RowsCount As Integer = dt.Rows.Count
                            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is
                            ' set and only the first 500 are kept. Exactly 500 rows are not
                            ' capped. If MaxRows is 0 or less, an empty table with the same
                            ' columns is kept.
                            If RowsCount > result.MaxRows Then
                                result.IsMaxRows = True
                                dt = If(result.MaxRows > 0, dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable(), dt.Clone())
                            End If

                            result.MasterData = dt
                            ' Only a table that loaded in full is added to the cache. A
                            ' SqlException or other failure from Fill skips this line, so failed
                            ' loads are not cached and the next Get tries again.
                            CacheItemList.Add(result)
                            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                        End If
                    Catch ex As SqlClient.SqlException
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' Success is as Finalise left it. A failed load returns here, before the
                    ' max-rows callback.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                ' Check for MaxRows
                If result.IsMaxRows Then
                    ' Runs on cache hits too, because IsMaxRows stays set on a capped item held in
                    ' the cache.
                    If QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows.Invoke(result)
                End If

                Return result

            Finally
                ' Placed in the outer Finally, so the hide callback runs on every return,
                ' including cache hits where the show callback was never invoked.
                If QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()
            End Try


    End Function

    ''' <summary>
    ''' It does not run the expiry pass that Get runs, so an expired item still counts until the
    ''' next Get removes it.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' The credentials are kept for the object's lifetime and used to open a new connection on each
    ''' cache miss.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

End Class
End Namespace
