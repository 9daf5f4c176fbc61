' Returns contact log status rows, taking them from the in-memory cache when an unexpired item
' exists and otherwise running usp_GetContactLogStatus. Get prunes expired items and picks the one
' with the latest expiry. It queries only when none remains, then trims the rows to the configured
' maximum and caches the new item. The procedure takes no parameters, so any cached item answers
' every request and no in-memory filtering follows.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLogStatus
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Read and pruned by every Get on this instance.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ContactLogStatus"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Takes no filters, so callers always receive the whole list, up to MaxRows.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim Result As New CacheItem
            Result.ProcName = "usp_GetContactLogStatus"
            Result.RootName = "ContactLogStatus"
            Result.RootDisplayName = "ContactLogStatus"
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Now
            Try
                'First remove all expired cache items

                For i As Integer = 1 To CacheItemList.Count
                    ' Runs once per item counted at the start. By default BlockingCollection takes
                    ' from the front and adds to the back, so each item is checked once and
                    ' unexpired ones go back; for example, four items with one expired leave
                    ' three.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
                Next

                ' The item with the latest expiry wins, and with no items left Result stays the
                ' fresh empty item.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    Result = item
                    Exit For
                Next

                ' Only the fresh item lacks MasterData, so this branch is the cache miss.
                If Result.MasterData Is Nothing Then
                    'No valid cache exists

                    Result.CacheItemID = Now.Ticks
                    ' Timeout, expiry minutes and row cap are read per procedure from
                    ' RENNONOR.DataLayer.
                    Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLogStatus)
                    Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLogStatus)
                    Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLogStatus)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New Data.DataTable
                    Dim startTicks As Long = Now.Ticks
                    ' SQLParameters is always empty here, so the procedure runs without
                    ' parameters.
                    Result.Parameters = Result.SQLParameters 'Add SQLParameters to Parameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Result.QueryTimeout, .CommandText = Result.ProcName}
                        cmd.Parameters.AddRange(Result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim CountFromSQL As Integer = dt.Rows.Count
                        ' For example, MaxRows 200 with 250 rows keeps 200 and sets IsMaxRows,
                        ' while MaxRows 0 keeps an empty table with the same columns.
                        If CountFromSQL > Result.MaxRows Then
                            Result.IsMaxRows = True
                            dt = If(Result.MaxRows > 0, dt.AsEnumerable.Take(Result.MaxRows).CopyToDataTable, dt.Clone())
                        End If
                        Result.MasterData = dt
                        ' Added before Finalise, and only after a successful Fill.
                        CacheItemList.Add(Result)
                        Result.Finalise(webUserName, startTicks)

                    Catch sqlEx As SqlException
                        Result.Finalise(webUserName, startTicks, , , sqlEx)
                    Catch ex As Exception
                        Result.Finalise(webUserName, startTicks, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose() 'Includes call to CloseConn
                        adapter?.Dispose()
                    End Try
                    ' A failed load skips the max-rows handler but still passes through the outer
                    ' Finally that hides the hourglass.
                    If Not Result.Success Then
                        Return Result
                    End If
                End If

                If Result.IsMaxRows Then
                    ' Also runs for cache hits, because IsMaxRows stays set on the cached item.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(Result)
                End If

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            ' Returned after the Finally block, so the hourglass is already hidden.
            Return Result
        End Function

    End Class
End Namespace
