' Serves bonded stock sale duty detail rows, keyed by OriginalSalesOrderLineID, from an in-memory
' cache and calls usp_GetBondedStockSaleDutyDetails on a miss. Get purges expired entries and then
' picks the latest-expiring cached item whose single argument matches. Failing that, it fetches,
' caps the rows at MaxRows and caches a new item. A hit returns the cached CacheItem itself, so
' the caller and later callers share one object and its MasterData.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleDutyDetails

    Public Class API

#Region "Constructor"
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Cache of fetched results held by this instance; BlockingCollection is thread-safe, so
        ''' purging and reading can overlap.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "BondedStockSaleDutyDetails"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region "Methods"
        Public Function [Get](
          Optional OriginalSalesOrderLineID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(OriginalSalesOrderLineID)

            result.ProcName = "usp_GetBondedStockSaleDutyDetails"
            result.RootName = "BondedStockSaleDutyDetails"
            result.RootDisplayName = "BondedStockSaleDutyDetails"

            Dim [error] As String = Nothing
            Dim q As Long

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'purge expired items
                Dim takenItem As CacheItem = Nothing
                ' The For bound is evaluated once, so each item present at the start is taken
                ' once. Live items are re-added at the end and expired ones are dropped. Example:
                ' 5 items with 2 expired leaves 3.
                For i As Integer = 1 To CacheItemList.Count
                    If Not CacheItemList.TryTake(takenItem) Then Exit For
                    If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                'find any potential matches
                For Each potentialItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Entries are tried latest-expiry first. A match needs ExactMatch on
                    ' OriginalSalesOrderLineID whether or not the entry is capped.
                    If potentialItem.IsMaxRows Then
                        'if a MaxRows cached item we have to do an exact match search
                        If ExactMatch(potentialItem.OriginalSalesOrderLineID, OriginalSalesOrderLineID) Then
                            result = potentialItem
                            Exit For
                        End If
                    Else
                        'not a MaxRows cached item so see if it is wide enough for a match
                        If Not ExactMatch(potentialItem.OriginalSalesOrderLineID, OriginalSalesOrderLineID) Then
                            Continue For
                        End If
                        result = potentialItem
                        Exit For
                    End If
                Next

                'if we've not got a potential match then go to the db.
                If result.MasterData Is Nothing Then

                    'initialise
                    result.CacheItemID = Date.Now.Ticks
                    ' A miss shows as MasterData still being Nothing, since entries are cached
                    ' only after their table is set. The tick value is the ID CacheExists searches
                    ' for.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSaleDutyDetails)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSaleDutyDetails)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSaleDutyDetails)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable

                    q = Date.Now.Ticks
                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            cmd = New SqlCommand With {.Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = result.QueryTimeout,
            .CommandText = result.ProcName}

                            ' SQLParameters is rebuilt on each read, so the command gets parameter
                            ' objects separate from result.Parameters, because a SqlParameter
                            ' cannot belong to two collections.
                            Call cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adapter.SelectCommand = cmd

                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            'strip out excess rows if MaxRows specified
                            Dim rows As Integer = dt.Rows.Count
                            ' A MaxRows of Nothing leaves the result uncapped. A MaxRows of 0 with
                            ' any rows keeps an empty table with the same columns.
                            If rows > result.MaxRows Then
                                ' Example: MaxRows 200 with 350 rows returned sets IsMaxRows and
                                ' keeps the first 200.
                                result.IsMaxRows = True
                                dt = If(result.MaxRows.Value > 0, dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, dt.Clone())
                            End If

                            result.MasterData = dt
                            ' Only a filled table is cached. A failed open or query throws before
                            ' this line, so the next call tries the database again.
                            Call CacheItemList.Add(result)
                            Call result.Finalise([error], q, Nothing, Nothing, Nothing, False)
                        Else
                            ' Raised so a connection failure is recorded through the same Finalise
                            ' path as other errors.
                            Throw New Exception(conn.ConnectionError)
                        End If

                    Catch ex As SqlException
                        ' Errors are stored on the result through Finalise rather than thrown to
                        ' the caller, and SqlException goes in its own argument.
                        Call result.Finalise([error], q, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        Call result.Finalise([error], q, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'if error simply return
                    If Not result.Success Then Return result

                End If

                ' This also runs on cache hits, so a capped entry is reported each time it is
                ' served.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                ' On a hit this is the cached instance, so changes a caller makes to its
                ' MasterData show up in later hits until the entry expires.
                Return result

            Finally
                ' This runs on every exit, cache hits included, even when the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

    End Class

End Namespace
