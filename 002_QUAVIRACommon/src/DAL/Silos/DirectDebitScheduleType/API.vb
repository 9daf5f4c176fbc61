' Returns usp_GetDirectDebitScheduleType data, narrowed by two optional flags, from a cache kept
' by each API instance. Get removes expired items, then picks the longest-lived cached item whose
' flags fit the request. If none fits, it queries the database, trims the table to MaxRows and
' caches the item. A successful result is passed through ApplyLinq with the requested flags before
' it is returned, while a failed query returns the unfiltered item. The default indexer checks
' whether an ID is cached.
Imports System.Collections.Concurrent

Namespace DAL.Silos.DirectDebitScheduleType

    Public Class API

#Region "Construction And Destruction"
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Holds items built for different flag pairs side by side; the selection loop below
        ''' decides which ones may serve a request.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DirectDebitScheduleType"
#End Region

#Region "Functions"
        ''' <summary>
        ''' Both flags default to False, which is the most general request.
        ''' </summary>
        Public Function [Get](Optional IsDirectDebit As Boolean = False, Optional IsNotComposite As Boolean = False) As CacheItem
            ' The fresh item carries the requested flags, so a cached copy later records which
            ' pair it was built for.
            Dim newCacheItem As New CacheItem(IsDirectDebit, IsNotComposite) With {
                .ProcName = "usp_GetDirectDebitScheduleType",
                .RootName = "DirectDebitScheduleType",
                .RootDisplayName = "DirectDebitScheduleType"
                }
            Dim webUserName As String = Nothing
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Takes the number of items present at the start; with the queue-backed
                ' collection, each is taken once and re-added only if it expires after now.
                For i = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                ' Scans from the latest expiry down and stops at the first item that fits the
                ' request.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        ' A truncated item is reused only when GeneralHelpers.ExactMatch accepts
                        ' both flag pairs.
                        If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsDirectDebit, IsDirectDebit) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsNotComposite, IsNotComposite) Then
                            newCacheItem = cachedItem
                            Exit For
                        End If
                    Else
                        ' A complete item built with a True flag is skipped when that flag is
                        ' requested False, because its table may be narrower. A complete item with
                        ' a False flag fits any request.
                        If cachedItem.IsDirectDebit AndAlso cachedItem.IsDirectDebit <> IsDirectDebit Then Continue For
                        If cachedItem.IsNotComposite AndAlso cachedItem.IsNotComposite <> IsNotComposite Then Continue For
                        ' Example: a complete item built for (False, False) serves a request for
                        ' (True, True), and ApplyLinq then narrows it. An item built for (True,
                        ' False) is not used for (False, False).
                        newCacheItem = cachedItem
                        Exit For
                    End If
                Next

                ' Reached when no cached item fit, including when the list is empty.
                If newCacheItem.MasterData Is Nothing Then
                    'No valid CacheItem found, so build a new one...
                    newCacheItem.CacheItemID = Date.Now.Ticks
                    newCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDirectDebitScheduleType)
                    newCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDirectDebitScheduleType)
                    ' Settings are keyed by this procedure's enum value.
                    newCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDirectDebitScheduleType)

                    Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTicks = Date.Now.Ticks
                    newCacheItem.Parameters = newCacheItem.SQLParameters
                    Try
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes a general Exception holding the connection's error
                        ' text.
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
                        ' Example: 120 rows with MaxRows 100 keep the first 100 and set IsMaxRows,
                        ' which later requires an exact flag match for reuse.
                        If iRows > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            ' A MaxRows of zero or less yields an empty table with the same
                            ' columns. Otherwise Take runs on a non-empty sequence, which
                            ' CopyToDataTable needs.
                            dt = If(newCacheItem.MaxRows > 0, dt.AsEnumerable().Take(newCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        newCacheItem.MasterData = dt

                        ' Cached before Finalise runs.
                        CacheItemList.Add(newCacheItem)

                        newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception
                        ' Non-SQL exceptions go in Finalise's fourth argument; SqlException is
                        ' caught first and goes in the fifth.
                        newCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'If the SqlCall fails, return the CacheItem immediately...
                    If Not newCacheItem.Success Then Return newCacheItem
                End If

                ' Receives the cached or fresh item before any flag filtering.
                If newCacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)
                ' The requested flags, not the cached item's own, are applied here, so one broad
                ' item can serve narrower requests.
                Return newCacheItem.ApplyLinq(IsDirectDebit, IsNotComposite)

            Finally
                ' Runs on every exit, including cache hits that never showed the hourglass.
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
                ' Expired items remain visible here until the next Get clears them.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

    End Class

End Namespace
