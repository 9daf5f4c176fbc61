' Loads the WooCommerce import retry list, optionally for one sales order WooCommerce ID, from a
' stored procedure through an in-memory cache. Get first drops expired cached items, then looks
' for a cached item that can serve the requested ID, newest expiry first. On a miss it fills a
' DataTable, trims it to MaxRows and adds the item to CacheItemList. A successful result is passed
' through CacheItem.ApplyLinq, which builds a new item and table for the caller. A failed load is
' returned as it is and is not cached.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_LogRetryList

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Shared by every Get on this instance; items leave only when they expire or when the
    ''' collection is cleared.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "WooCommerceImport_LogRetryList"
   ''' <summary>
   ''' True when any cached item has this ID, found by a full scan.
   ''' </summary>
   Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         Dim items = (
                From item In CacheItemList
                Where item.CacheItemID = id)
         Dim i As Integer = items.Count
         Return i > 0
      End Get
   End Property
    Public Function [Get](
        Optional SalesOrderWooCommerceID As Integer? = Nothing) _
        As CacheItem

        ' Starts with no MasterData; the miss check below relies on this unless a cached item
        ' replaces it.
        Dim inputCacheItem As New CacheItem(SalesOrderWooCommerceID)
        inputCacheItem.ProcName = "usp_GetWooCommerceImport_LogRetryList"
        inputCacheItem.RootName = "WooCommerceImport_LogRetryList"
        inputCacheItem.RootDisplayName = "WooCommerceImport_LogRetryList"
        Dim webUserName As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            'remove expired items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'find cache item
            'only get cache item if SQL and Linq params match
            'order by most recently created / refreshed
            Dim resultItem As CacheItem
            ' Ordering by expiry, newest first, makes the most recently loaded or refreshed item
            ' win.
            For Each cachedItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                ' A truncated item holds only its first MaxRows rows, so it is reused only when
                ' ExactMatch holds for the cached and requested IDs; filtering it for another ID
                ' could miss rows cut off by the limit.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderWooCommerceID, SalesOrderWooCommerceID) Then
                        inputCacheItem = cachedItem
                        Exit For
                    End If
                ElseIf cachedItem.SalesOrderWooCommerceID IsNot Nothing AndAlso
                    Not GeneralHelpers.ExactMatch(cachedItem.SalesOrderWooCommerceID, SalesOrderWooCommerceID) Then
                    'Cache found but no match
                    Continue For
                Else
                    ' Reached by a complete item with no ID, which holds all rows and serves any
                    ' request, or by a complete item whose ID matches.
                    inputCacheItem = cachedItem
                    Exit For
                End If
            Next

            'if not in cache then get data from SQL
            If inputCacheItem.MasterData Is Nothing Then
                ' Ticks at load time become the ID that CacheExists looks up.
                inputCacheItem.CacheItemID = Date.Now.Ticks
                inputCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceImport_LogRetryList)
                inputCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceImport_LogRetryList)
                ' Timeout, expiry minutes and row limit come from per-procedure data-layer
                ' settings.
                inputCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceImport_LogRetryList)

               Using conn As New Connection
                    Using adapter As New SqlClient.SqlDataAdapter
                        Dim cmd As SqlClient.SqlCommand
                        Dim dt As New DataTable
                        Dim startTicks As Long = DateTime.Now.Ticks

                        ' Built from the requested ID carried by the fresh item.
                        inputCacheItem.Parameters = inputCacheItem.SQLParameters
                        Try
                            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                            If Not conn.OpenConn(
                                _appDbCredentials.Server,
                                _appDbCredentials.Database,
                                _appDbCredentials.UserName,
                                _appDbCredentials.Password) Then
                                Throw New Exception(conn.ConnectionError)
                            End If

                            cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = inputCacheItem.QueryTimeout,
                                .CommandText = inputCacheItem.ProcName
                            }
                            cmd.Parameters.AddRange(inputCacheItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()
                            Dim rowCount As Integer = dt.Rows.Count

                            ' With MaxRows 500 and 620 rows, IsMaxRows is set and the first 500
                            ' rows are kept. With MaxRows 0, the table becomes an empty clone that
                            ' keeps only the columns.
                            If rowCount > inputCacheItem.MaxRows Then
                                inputCacheItem.IsMaxRows = True
                                dt = If(inputCacheItem.MaxRows > 0, dt.AsEnumerable.Take(inputCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                            End If
                            inputCacheItem.MasterData = dt
                            ' Reached only after the fill succeeds, so a failed load never enters
                            ' the cache.
                            CacheItemList.Add(inputCacheItem)
                            inputCacheItem.Finalise(webUserName, startTicks)

                        Catch ex As SqlClient.SqlException
                            inputCacheItem.Finalise(webUserName, startTicks, sqlException:=ex)
                        Catch ex As Exception
                            inputCacheItem.Finalise(webUserName, startTicks, exception:=ex)
                        Finally
                            conn.CloseConn()
                        End Try

                    End Using
                End Using

                ' Returned without the max-rows callback or filtering.
                If Not inputCacheItem.Success Then Return inputCacheItem
            End If

            If inputCacheItem.IsMaxRows Then
                ' Called for cache hits as well as fresh loads, whenever the item is truncated.
                RENNONOR.HandleDALIsMaxRows?.Invoke(inputCacheItem)
            End If

            'apply LINQ
            resultItem = inputCacheItem.ApplyLinq(SalesOrderWooCommerceID)

            ' The item built by ApplyLinq has its own table, so changes to it do not reach the
            ' cached MasterData.
            Return resultItem
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
   
End Class

End Namespace
