' Serves contact log rows from an in-memory cache or from the usp_GetContactLog stored procedure,
' and deletes contact logs through usp_DeleteContactLog. Get first prunes expired entries from
' CacheItemList, then looks for a cached item whose IDs cover the request. Only when none is found
' does it run the procedure, trim the rows to the configured maximum and add the new item to the
' list. Either way, ApplyLinq on CacheItem narrows the rows to the requested IDs before they are
' returned. Delete runs its procedure and then calls CacheExpiry.ExpireDeleteRelatedCache, which
' clears the lists of this and related silos so that later Get calls query again.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog
    Public Class API

        ''' <summary>
        ''' Used by both Get and Delete for every OpenConn call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Read and pruned by every Get on this instance, and cleared as a whole by
        ''' CacheExpiry.ExpireDeleteRelatedCache through RENNONOR.DataLayer.ContactLog.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ContactLog"
        ''' <summary>
        ''' Default property, so api(id) is True when any cached item has CacheItemID equal to id;
        ''' those IDs come from Now.Ticks when an item is loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Any ID left as Nothing adds no filter, so Get() with no arguments returns every row the
        ''' procedure gives, up to MaxRows.
        ''' </summary>
        Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ContactLogID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
            Dim Result As New CacheItem(ClientID, ContactLogID, SupplierID)
            Result.ProcName = "usp_GetContactLog"
            Result.RootName = "ContactLog"
            Result.RootDisplayName = "ContactLog"
            Dim webUserName As String = Nothing
            ' Activity is stamped even when the cache answers the request.
            RENNONOR.LastActivityDateTime = Now
            Try
                'First remove all expired cache items

                Dim keptItems As New List(Of CacheItem)
                ' Drains the whole collection and re-adds only items whose ExpiryDateTime is still
                ' in the future; for example, three items with one past expiry leave two.
                Dim takenItem As CacheItem = Nothing
                While CacheItemList.TryTake(takenItem)
                    If takenItem.ExpiryDateTime > Now Then keptItems.Add(takenItem)
                End While
                For Each item As CacheItem In keptItems
                    CacheItemList.Add(item)
                Next

                ' Items that expire latest are checked first, so the most recently loaded match
                ' wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated set lacks the rows past MaxRows, so it cannot safely answer any
                    ' wider or different request.
                    If item.IsMaxRows Then
                        'For sets which are non-exclusive in terms of parameters (includes a row limit) require an exact match on all parameters

                        If item.ClientID.ExactMatch(ClientID) AndAlso
                             item.ContactLogID.ExactMatch(ContactLogID) AndAlso
                             item.SupplierID.ExactMatch(SupplierID) Then
                            Result = item
                            Exit For
                        End If

                    Else
                        'For exclusive parameters find first result (highest expiry date first) where it is subset of criteria

                        If item.ClientID.HasValue AndAlso Not item.ClientID.ExactMatch(ClientID) Then Continue For
                        If item.ContactLogID.HasValue AndAlso Not item.ContactLogID.ExactMatch(ContactLogID) Then Continue For
                        If item.SupplierID.HasValue AndAlso Not item.SupplierID.ExactMatch(SupplierID) Then Continue For

                        ' An item whose IDs are all Nothing passes every check, so a full load
                        ' serves any later request. An item holding only ClientID 5 is considered
                        ' for any request whose ClientID ExactMatch accepts, whatever its
                        ' SupplierID.
                        Result = item
                        Exit For

                    End If
                Next

                ' A found item already has MasterData, so only the fresh CacheItem built at the
                ' top of Get reaches the database.
                If Result.MasterData Is Nothing Then
                    'No valid cache exists

                    Result.CacheItemID = Now.Ticks
                    ' Timeout, expiry minutes and row cap are read per procedure from
                    ' RENNONOR.DataLayer.
                    Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLog)
                    Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLog)
                    Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLog)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New Data.DataTable
                    Dim startTicks As Long = Now.Ticks
                    ' SQLParameters is empty for this silo, so the procedure runs unfiltered and
                    ' filtering happens later in ApplyLinq.
                    Result.Parameters = Result.SQLParameters 'Add SQLParameters to Parameters
                    Try
                        ' The hourglass is shown only when the database is hit, while the outer
                        ' Finally hides it on every path.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an ordinary exception, so the Catch below
                            ' records it through Finalise.
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Result.QueryTimeout, .CommandText = Result.ProcName}
                        cmd.Parameters.AddRange(Result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim CountFromSQL As Integer = dt.Rows.Count
                        ' For example, MaxRows 500 with 620 rows keeps the first 500 and flags the
                        ' item, while MaxRows 0 keeps an empty copy with the same columns.
                        If CountFromSQL > Result.MaxRows Then
                            Result.IsMaxRows = True
                            dt = If(Result.MaxRows > 0, dt.AsEnumerable.Take(Result.MaxRows).CopyToDataTable, dt.Clone())
                        End If
                        Result.MasterData = dt
                        ' The item joins the cache before Finalise runs, and only after Fill has
                        ' succeeded.
                        CacheItemList.Add(Result)
                        Result.Finalise(webUserName, startTicks)

                    Catch sqlEx As SqlException
                        ' Errors go to Finalise instead of being rethrown, so callers must check
                        ' Success.
                        Result.Finalise(webUserName, startTicks, , , sqlEx)
                    Catch ex As Exception
                        Result.Finalise(webUserName, startTicks, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose() 'Includes call to CloseConn
                        adapter?.Dispose()
                    End Try
                    ' A failed load returns without ApplyLinq and without the max-rows handler.
                    If Not Result.Success Then
                        Return Result
                    End If
                End If

                If Result.IsMaxRows Then
                    ' Lets the host react to a truncated set, whether it came from the cache or
                    ' was just loaded.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(Result)
                End If

                ' A cache hit loaded for a wider request still returns only the rows matching
                ' these IDs.
                Return Result.ApplyLinq(ClientID, ContactLogID, SupplierID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Failures are reported through Finalise on the result instead of being thrown.
        ''' </summary>
        Public Function Delete(ByVal ContactLogID As Integer?) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.Input, ContactLogID))
                Dim Result As New ProcResult With {.ProcName = "usp_DeleteContactLog", .RootName = "ContactLog", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteContactLog), .CommandText = Result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    Result.Finalise(webUserName, startTicks)
                Catch sqlEx As SqlException
                    Result.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    Result.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' This runs in Finally, so related caches are cleared even when the delete
                    ' failed, and each listed silo queries again on its next Get.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose() 'Includes call to CloseConn
                End Try
                Return Result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
