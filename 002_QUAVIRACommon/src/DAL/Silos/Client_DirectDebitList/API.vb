' Answers client direct debit list requests from an in-memory cache placed in front of the
' usp_GetClient_DirectDebitList stored procedure. Get first removes expired entries. It then looks
' for a cached entry whose parameters can serve the request, checking the latest-expiring entries
' first. Only when no entry is found does it run the procedure, trim the rows to MaxRows and add
' the result to the cache. The item that is found or built is then passed through ApplyLinq with
' the four flags. HideDALHourGlass runs in the outer Finally on every exit.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Namespace DAL.Silos.Client_DirectDebitList

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Entries last for the life of this API instance and are shared by every Get call on it.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_DirectDebitList"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional DateFrom As DateTime? = Nothing, Optional DateTo As DateTime? = Nothing, Optional DirectDebitScheduleTypeID As Integer? = Nothing, Optional IsNotCredit As Boolean = False, Optional IsNotZero As Boolean = False, Optional IsNotWWAgency As Boolean = False, Optional IsWWAgency As Boolean = False) As CacheItem
            Dim item As New CacheItem(DateFrom, DateTo, DirectDebitScheduleTypeID, IsNotCredit, IsNotZero, IsNotWWAgency, IsWWAgency)
            item.ProcName = "usp_GetClient_DirectDebitList"
            item.RootName = "Client_DirectDebitList"
            item.RootDisplayName = "Client_DirectDebitList"
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Remove old cache entries
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Count is read once when the loop starts, so each existing entry is taken
                    ' once. The default backing store is a ConcurrentQueue, so an unexpired entry
                    ' goes back at the end of the queue and an expired one is dropped. If TryTake
                    ' fails, taken stays Nothing and AndAlso stops before the expiry check.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Find first valid cached item
                For Each ci In CacheItemList.OrderByDescending(Function(s) s.ExpiryDateTime)
                    ' A truncated entry holds only part of the rows, so it can serve a request
                    ' only when every parameter matches.
                    If ci.IsMaxRows Then
                        ' If the previous query gave the maximum number of rows permitted then ignore the qp_xxx filters
                        If ci.DateFrom.ExactMatch(DateFrom) AndAlso ci.DateTo.ExactMatch(DateTo) AndAlso
                           ci.DirectDebitScheduleTypeID.ExactMatch(DirectDebitScheduleTypeID) AndAlso
                           ci.IsNotCredit.ExactMatch(IsNotCredit) AndAlso
                           ci.IsNotZero.ExactMatch(IsNotZero) AndAlso
                           ci.IsNotWWAgency.ExactMatch(IsNotWWAgency) AndAlso
                           ci.IsWWAgency.ExactMatch(IsWWAgency) Then
                            item = ci
                            Exit For
                        End If
                    Else
                        If ci.DateFrom.ExactMatch(DateFrom) AndAlso ci.DateTo.ExactMatch(DateTo) AndAlso ci.DirectDebitScheduleTypeID.ExactMatch(DirectDebitScheduleTypeID) Then
                            ' Not applies after the comparison. An entry with a flag set serves
                            ' only requests with the same flag, while an entry without it holds
                            ' the wider set. For example, an entry with IsNotCredit False is
                            ' reused for a request with True, but an entry with True is skipped
                            ' for a request with False.
                            If ci.IsNotCredit AndAlso Not ci.IsNotCredit = IsNotCredit Then Continue For
                            If ci.IsNotZero AndAlso Not ci.IsNotZero = IsNotZero Then Continue For
                            If ci.IsNotWWAgency AndAlso Not ci.IsNotWWAgency = IsNotWWAgency Then Continue For
                            If ci.IsWWAgency AndAlso Not ci.IsWWAgency = IsWWAgency Then Continue For
                            item = ci
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached entry replaced the new item.
                If item.MasterData Is Nothing Then
                    ' No valid cache entry, run query and cache the results
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_DirectDebitList)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_DirectDebitList)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_DirectDebitList)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks = Date.Now.Ticks
                    item.Parameters = item.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {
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

                        Dim totalRows = dt.Rows.Count
                        ' E.g. MaxRows 500 and 620 rows: the first 500 are kept and IsMaxRows is
                        ' set. With MaxRows 0, an empty table with the same columns is kept.
                        If totalRows > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = If(item.MaxRows > 0, dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable, dt.Clone())
                        End If
                        item.MasterData = dt

                        ' The item is cached only after a successful fill, so a query that throws
                        ' is never added.
                        CacheItemList.Add(item)
                        item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed item returns without the max-rows hook or ApplyLinq.
                    If Not item.Success Then
                        Return item ' return error
                    End If

                End If

                ' This runs for both freshly queried and cached truncated items.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                Return item.ApplyLinq(IsNotCredit, IsNotZero, IsNotWWAgency, IsWWAgency)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class


End Namespace
