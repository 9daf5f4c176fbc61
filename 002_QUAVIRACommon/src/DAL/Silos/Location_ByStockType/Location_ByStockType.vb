Namespace DAL.Silos.Location_ByStockType


    ''' <summary>
    ''' Holds the database credentials and a per-instance cache of CacheItem results for
    ''' usp_GetLocation_ByStockType. Get prunes expired entries, looks for a reusable entry, and
    ''' queries the procedure only when none fits.
    ''' </summary>
    Public Class API

#Region "Member Variables"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region "Properties"

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Location_ByStockType"

        ''' <summary>
        ''' Looks only at the entry id, so an expired entry that has not been pruned yet still
        ''' counts as existing.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get

                Return (From item In CacheItemList Where item.CacheItemID = id).Any()

            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' Same cache-or-query flow as the other location lists, keyed on all four arguments, with
        ''' IsActive also applied to the rows before they are returned.
        ''' </summary>
        Public Function [Get](Optional InBondDelivery As Boolean = False, Optional StockTypeID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional CanDutyPaidDispatchFromBond As Boolean = False) As CacheItem

            ' The fresh item carries the request's four values. If no cached entry replaces it,
            ' its MasterData stays empty and that triggers the query below.
            Dim result As New CacheItem(InBondDelivery, StockTypeID, IsActive, CanDutyPaidDispatchFromBond)
            result.ProcName = "usp_GetLocation_ByStockType"
            result.RootName = "Location_ByStockType"
            result.RootDisplayName = "Location_ByStockType"

            Dim webUserName As String = Nothing

            ' The activity time is stamped on every call, whether the answer comes from the cache
            ' or from the database.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' The outer Finally hides the hourglass on every exit, including the early return of a
            ' failed query and the path that never showed it.
            Try

                ' The count is read once, so each entry present at the start is taken once.
                ' Unexpired entries are added back and expired ones are dropped. For example, with
                ' three entries of which one has expired, two remain after the loop.
                For attempt As Integer = 1 To CacheItemList.Count
                    Dim discard As CacheItem = Nothing
                    If CacheItemList.TryTake(discard) AndAlso discard.ExpiryDateTime > Date.Now Then CacheItemList.Add(discard)
                Next

                ' Latest expiry first, so the newest usable entry wins.
                For Each cached In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' A capped entry must match all four values exactly, because rows a different
                    ' request needs may have been cut.
                    If cached.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.InBondDelivery, InBondDelivery) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.StockTypeID, StockTypeID) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.IsActive, IsActive) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.CanDutyPaidDispatchFromBond, CanDutyPaidDispatchFromBond) Then
                            result = cached
                            Exit For
                        End If
                    ElseIf cached.InBondDelivery <> InBondDelivery Then
                        Continue For
                    ElseIf Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.StockTypeID, StockTypeID) Then
                        Continue For
                    ElseIf cached.IsActive AndAlso cached.IsActive <> IsActive Then
                        ' A cached IsActive False entry serves any IsActive request, because
                        ' ApplyLinq filters it later. A cached True entry serves only True
                        ' requests. For example, a True request reuses a False entry, but a False
                        ' request skips a True entry.
                        Continue For
                    ElseIf cached.CanDutyPaidDispatchFromBond <> CanDutyPaidDispatchFromBond Then
                        Continue For
                    Else
                        ' Every uncapped check has passed, so this entry is reused and no query
                        ' runs.
                        result = cached
                        Exit For
                    End If
                Next

                ' No usable cached entry, so the procedure is queried.
                If result.MasterData Is Nothing Then

                    ' The creation time in ticks becomes the entry id.
                    result.CacheItemID = Date.Now.Ticks

                    ' Timeout, expiry and row cap are looked up per procedure on each fresh query,
                    ' so changes to those settings affect only new entries.
                    result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation_ByStockType)
                    result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation_ByStockType)
                    result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation_ByStockType)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open throws here. The general catch below then passes it to
                        ' Finalise as a non-SQL error.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            ' Parameters come from the request values that the item was built
                            ' with.
                            cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = result.QueryTimeout,
                                .CommandText = result.ProcName
                            }
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adapter.SelectCommand = cmd

                            ' BeginLoadData suspends notifications and index upkeep while the
                            ' adapter fills the table. EndLoadData turns them back on.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            Dim rowCount As Integer = dt.Rows.Count
                            ' For example, with MaxRows 500 and 620 rows, the first 500 are kept
                            ' and IsMaxRows is set. A Nothing MaxRows never cuts rows.
                            If rowCount > result.MaxRows Then
                                result.IsMaxRows = True
                                ' A cap of zero keeps the columns but no rows. For example, with
                                ' MaxRows 0 and 3 rows, an empty table with the same schema is
                                ' stored.
                                dt = If(result.MaxRows.Value > 0, dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable(), dt.Clone())
                            End If

                            result.MasterData = dt

                            ' This line is reached only after a fill without an exception, so
                            ' failed queries are not cached.
                            CacheItemList.Add(result)

                            ' Finalise runs after the entry is already cached, and it receives the
                            ' start ticks taken before the connection opened.
                            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                        End If

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go in the fifth Finalise argument and other errors in the
                        ' fourth, so callers can tell the two kinds apart.
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection and adapter are released on both success and failure.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed result is returned as is: it is not cached, the max-rows handler is
                    ' not called and ApplyLinq is not applied.
                    If Not result.Success Then
                        Return result
                    End If

                End If

                If result.IsMaxRows Then
                    ' The handler also fires when a capped entry is reused from the cache, not
                    ' only right after a query.
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' Applies IsActive in memory. This is needed when the entry was reused from a
                ' broader IsActive False fetch.
                Return result.ApplyLinq(IsActive)
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
