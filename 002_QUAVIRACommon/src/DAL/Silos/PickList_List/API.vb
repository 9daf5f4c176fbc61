' Serves pick-list queries through an in-memory cache in front of the usp_GetPickList_List stored
' procedure. Get drops expired entries, then looks for a cached result whose filters cover the
' request. On a miss it fills a DataTable from the database, trims it to the configured row limit
' and caches it. Either way, CacheItem.ApplyLinq narrows the result into a new item, so cached
' entries keep their full rows.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.PickList_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Thread-safe store shared by every Get call on this instance: each call prunes it by
        ''' ExpiryDateTime and adds any table it reads from the database.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PickList_List"

        Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
            Optional DateFrom As Date? = Nothing,
            Optional DateTo As Date? = Nothing,
            Optional FromLocationID As Int32? = Nothing,
            Optional IsUnconfirmed As Boolean = False,
            Optional PickListRef As String = Nothing,
            Optional ToLocationID As Int32? = Nothing
        ) As CacheItem
            ' Carries the requested filters; on a miss this same object is filled and cached,
            ' otherwise the matching cache entry replaces it.
            Dim item As New CacheItem(DateFrom, DateTo, FromLocationID, IsUnconfirmed, PickListRef, ToLocationID) With {
                .ProcName = "usp_GetPickList_List",
                .RootName = "PickList_List",
                .RootDisplayName = "PickList_List"
            }
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Now

            Try
                'flush any old cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
                Next

                ' Is there a cached version (like a "poor mans" DAL), get the newest to the oldest until found or exhuasted
                Dim cachedMasterData As CacheItem
                ' Latest expiry first, so the most recently fetched covering result wins.
                For Each cachedMasterData In CacheItemList.OrderByDescending(Function(itm) itm.ExpiryDateTime)
                    ' Is this result set from a previous maxrows condition?
                    If cachedMasterData.IsMaxRows Then
                        ' A truncated result does not hold every row of a narrower query, so it is
                        ' reused only when all six filters match exactly.
                        If _
                            cachedMasterData.DateFrom.ExactMatch(DateFrom) AndAlso
                            cachedMasterData.DateTo.ExactMatch(DateTo) AndAlso
                            cachedMasterData.FromLocationID.ExactMatch(FromLocationID) AndAlso
                            cachedMasterData.IsUnconfirmed.ExactMatch(IsUnconfirmed) AndAlso
                            cachedMasterData.PickListRef.ExactMatch(PickListRef) AndAlso
                            cachedMasterData.ToLocationID.ExactMatch(ToLocationID) Then
                            item = cachedMasterData
                            Exit For
                        End If
                        Continue For
                    End If
                    ' Dates are sent only to the procedure and never filtered locally, so they
                    ' must match exactly.
                    If Not cachedMasterData.DateFrom.ExactMatch(DateFrom) Then Continue For
                    If Not cachedMasterData.DateTo.ExactMatch(DateTo) Then Continue For
                    ' A cached Nothing means rows were fetched for every location, so they cover
                    ' any requested one and ApplyLinq narrows them later; PickListRef and
                    ' ToLocationID below work the same way.
                    If cachedMasterData.FromLocationID IsNot Nothing AndAlso
                        Not cachedMasterData.FromLocationID.ExactMatch(FromLocationID) Then Continue For
                    ' A cached False counts as unfiltered and serves any request; a cached True
                    ' serves only a True request.
                    If cachedMasterData.IsUnconfirmed AndAlso
                        Not cachedMasterData.IsUnconfirmed = IsUnconfirmed Then Continue For
                    If cachedMasterData.PickListRef IsNot Nothing AndAlso
                        Not cachedMasterData.PickListRef.ExactMatch(PickListRef) Then Continue For
                    If cachedMasterData.ToLocationID IsNot Nothing AndAlso
                        Not cachedMasterData.ToLocationID.ExactMatch(ToLocationID) Then Continue For

                    item = cachedMasterData
                    Exit For
                Next

                ' A fresh item has no MasterData, so this branch runs only when no cache entry
                ' matched.
                If item.MasterData Is Nothing Then
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickList_List)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickList_List)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickList_List)

                    Dim connection As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter, dt As New DataTable

                    'start execution timer here
                    Dim startTicks = DateTime.Now.Ticks

                    ' SQLParameters calls CreateParameter again on each read, so the command gets
                    ' a separate list from the one stored in Parameters.
                    item.Parameters = item.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception, so the general Catch passes it to
                        ' Finalise.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'check for maxrows condition
                        If dt.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = If(item.MaxRows > 0, dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable(), dt.Clone())
                        End If

                        item.MasterData = dt

                        ' Reached only after Fill succeeds, so a failed read never enters the
                        ' cache.
                        CacheItemList.Add(item)

                        item.Finalise(webUserName, startTicks)

                    Catch ex As SqlException
                        item.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        item.Finalise(webUserName, startTicks, Nothing, ex)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try
                    ' On failure the raw item is returned without the max-rows handler or local
                    ' filtering.
                    If Not item.Success Then Return item
                End If

                ' Also runs on cache hits, since a reused truncated entry keeps IsMaxRows.
                If item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If
                ' Dates are not passed because a hit already required them to match exactly.
                Return item.ApplyLinq(FromLocationID, IsUnconfirmed, PickListRef, ToLocationID)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
