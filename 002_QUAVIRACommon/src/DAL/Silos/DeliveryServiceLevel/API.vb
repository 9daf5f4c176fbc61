' Serves the result table of the usp_GetDeliveryServiceLevel procedure through an in-memory cache
' kept by each API instance. Get first drops expired items from CacheItemList and reuses the one
' that expires last. Only when nothing is left does it open a connection with the stored
' credentials, fill a DataTable, trim it to MaxRows and store the new item. Each query outcome,
' success or exception, goes through Finalise. The default indexer reports whether an ID is in the
' cache.
Imports System.Collections.Concurrent

Namespace DAL.Silos.DeliveryServiceLevel

    Public Class API

#Region "Construction And Destruction"
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Shared by every call on this instance. The default BlockingCollection is backed by a
        ''' FIFO queue, so taking Count items from the front and re-adding survivors at the back
        ''' visits each item once.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DeliveryServiceLevel"
#End Region

#Region "Functions"
        Public Function [Get]() As CacheItem
            Dim newCacheItem As New CacheItem With {
                .ProcName = "usp_GetDeliveryServiceLevel",
                .RootName = "DeliveryServiceLevel",
                .RootDisplayName = "DeliveryServiceLevel"
                }
            ' Stays Nothing and is passed unchanged to every Finalise call below.
            Dim webUserName As String = Nothing
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                Dim takenItem As CacheItem = Nothing
                ' Count is read once, when the loop starts. Survivors go back on the tail, and any
                ' item whose ExpiryDateTime is at or before now is dropped; for example, three
                ' items with one expired leave two.
                For takeCount = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                ' Only the first item in descending expiry order is taken, the one valid longest.
                ' If the list is empty, the fresh item built at the top of Get is kept.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    newCacheItem = cachedItem
                    Exit For
                Next

                ' Items are stored only after MasterData has been given a table, so a cached pick
                ' never enters this branch.
                If newCacheItem.MasterData Is Nothing Then
                    'No valid CacheItem found, so build a new one...
                    newCacheItem.CacheItemID = Date.Now.Ticks
                    newCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryServiceLevel)
                    newCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryServiceLevel)
                    newCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryServiceLevel)

                    Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTicks = Date.Now.Ticks
                    ' SQLParameters builds a new list on every read, so Parameters and the command
                    ' each get their own list.
                    newCacheItem.Parameters = newCacheItem.SQLParameters
                    Try
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into a plain Exception carrying the connection's
                        ' error text, so the general catch handles it.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newCacheItem.QueryTimeout,
                                .CommandText = newCacheItem.ProcName
                            }
                        cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'If MaxRows has been specified, then trim as necessary
                        Dim iRows = dt.Rows.Count
                        ' Trims only when the row count exceeds MaxRows. For example, 250 rows
                        ' with MaxRows 200 keep the first 200 and set IsMaxRows.
                        If iRows > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            ' When MaxRows is zero or less, the result becomes an empty table with
                            ' the same columns; for example, 5 rows with MaxRows 0 give 0 rows and
                            ' IsMaxRows True.
                            dt = If(newCacheItem.MaxRows > 0, dt.AsEnumerable().Take(newCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        newCacheItem.MasterData = dt

                        ' The item joins the cache before Finalise runs.
                        CacheItemList.Add(newCacheItem)

                        newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception
                        ' General exceptions go in Finalise's fourth argument and SqlException in
                        ' its fifth; the SqlException catch comes first.
                        newCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'If the SqlCall fails, return the CacheItem immediately...
                    If Not newCacheItem.Success Then Return newCacheItem
                End If

                ' Reached on a cache hit or a successful query, so a truncated cached item fires
                ' this callback again on every hit.
                If newCacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
                Return newCacheItem

            Finally
                ' Runs on every exit from Get, including cache hits where the show callback was
                ' never invoked.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Indexers"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Expired items still count here until the next Get removes them.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

    End Class

End Namespace
