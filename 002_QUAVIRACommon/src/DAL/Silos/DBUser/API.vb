' Provides data access for DBUser records: Get reads them through a stored procedure behind an
' in-memory cache, while Save and Delete run their own stored procedures and then call
' CacheExpiry. Each call stamps RENNONOR.LastActivityDateTime, opens its own Framework.Connection
' with the credentials given to the constructor, and brackets the database work with the RENNONOR
' hourglass callbacks. Get first discards expired entries from CacheItemList, then reuses the
' newest-expiring entry whose DBUserID matches, and only queries the database when no match was
' found; fresh results are trimmed to MaxRows and appended to the list. Errors raised while
' opening the connection or running a procedure are caught and recorded through Finalise on the
' returned object, which callers inspect instead of catching exceptions.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.DBUser
    Public Class API
        ''' <summary>
        ''' Every Get, Save and Delete on this instance opens its connection with these stored
        ''' credentials.
        ''' </summary>
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by all calls on this instance. Get removes expired entries and appends new
        ''' results here, so the list can hold several entries for the same DBUserID.
        ''' </summary>
        Friend Property CacheItemList As _
            New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser"
        ''' <summary>
        ''' Declared Default, so indexing an instance with a Long, as in api(5), reads this
        ''' property.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) _
                                               item.CacheItemID = id _
                                                ).Any()
            End Get
        End Property
        ''' <summary>
        ''' Only DBUserID takes part in cache matching. IsAccountManager is applied afterwards
        ''' through ApplyLinq, so one cached entry serves both flag values.
        ''' </summary>
        Public Function [Get](Optional DBUserID As Integer? = Nothing, Optional IsAccountManager As Boolean = False) As CacheItem
            ' A new item has no MasterData. It is replaced by a cached entry on a hit, and the
            ' MasterData check afterwards decides whether the query runs.
            Dim CacheItem As New CacheItem(DBUserID)
            CacheItem.ProcName = "usp_Permissions_GetDBUser"
            CacheItem.RootName = "DBUser"
            CacheItem.RootDisplayName = "DBUser"
            Dim webUserName As String = Nothing
            ' The timestamp is updated on every call, cache hits included.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                'Clean up expired cache in CacheItemList
                Dim cutoff As DateTime = DateTime.Now
                ' Count is read once, so each entry present at the start is taken once and
                ' re-queued only if still live. With the default queue ordering, three entries
                ' with one expired give three takes and two Adds, leaving two. If another thread
                ' empties the list first, TryTake fails and the sweep stops early.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    ' The comparison is strictly greater, so an entry expiring exactly at the
                    ' cutoff is dropped.
                    If taken.ExpiryDateTime > cutoff Then CacheItemList.Add(taken)
                Next
                'CacheItemList may have more than one entry for same ID.
                'We want the cacheItem with the LATEST expiry date 
                For Each item In CacheItemList.OrderByDescending(Function(item2) item2.ExpiryDateTime)
                    If item.IsMaxRows Then
                        ' Both trimmed and untrimmed entries are reused only when ExactMatch holds
                        ' for the stored and requested DBUserID. Because of the descending order,
                        ' the first such entry is the one that lives longest.
                        If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then 'exact match when unconstrained
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        If Not GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
                            Continue For
                        Else
                            CacheItem = item
                            Exit For
                        End If
                    End If
                Next
                'EXECUTE Query if NOT CACHED
                If CacheItem.MasterData Is Nothing Then
                    'CacheItemID = unique identifier for the "same" Query. Query parameters must ExactMatch param values in cacheItem.
                    'We use Ticks to achieve unique ID for: same or differing QueryParams. 
                    '2**63-1 (9,223,372,036,854,775,807) Long.MaxValue
                    CacheItem.CacheItemID = DateTime.Now.Ticks
                    ' These three settings are looked up per procedure. MaxRows decides the
                    ' trimming further down.
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser)
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim results As New DataTable
                    ' The start tick count goes to Finalise so it can work out the call's
                    ' duration, on success or failure.
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' Parameters are copied before the query runs, so they are available to
                    ' Finalise even when the query fails.
                    CacheItem.Parameters = CacheItem.SQLParameters ' required for logging
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A False from OpenConn becomes an exception carrying ConnectionError. It
                        ' lands in the general Catch and is finalised like any other failure.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
                        cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' BeginLoadData and EndLoadData suspend DataTable notifications and
                        ' constraint checks while Fill loads the rows.
                        results.BeginLoadData()
                        adapter.Fill(results)
                        results.EndLoadData()
                        ' With MaxRows 500, 620 rows sets IsMaxRows and keeps the first 500, while
                        ' exactly 500 rows is not flagged. If MaxRows were 0, Take would yield no
                        ' rows and CopyToDataTable would throw, ending in the general Catch.
                        If results.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            results = (From row In results.AsEnumerable() Take CacheItem.MaxRows).CopyToDataTable()
                        End If
                        CacheItem.MasterData = results
                        ' The item is added only after a successful fill, so failed queries never
                        ' enter the cache. Finalise runs after the Add.
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(webUserName, startTicks)
                    Catch ex As SqlException
                        CacheItem.Finalise(webUserName, startTicks, SqlException:=ex)
                    Catch ex As Exception
                        CacheItem.Finalise(webUserName, startTicks, exception:=ex)
                    Finally
                        ' Cleanup runs on success and failure alike. The connection and adapter
                        ' belong to this call only.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed query returns the raw item without ApplyLinq or the max-rows
                    ' callback, so the caller must check Success.
                    If Not CacheItem.Success Then Return CacheItem
                End If
                ' The callback also fires on cache hits, because IsMaxRows is stored on the cached
                ' entry.
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
                ' The caller receives ApplyLinq's result rather than the cached item itself.
                Return CacheItem.ApplyLinq(IsAccountManager)
            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Sends every field to the save procedure. DBUserID is InputOutput, and the value the
        ''' procedure writes back becomes ReturnValue.
        ''' </summary>
        Public Function Save(DBUserID As Integer?, DisplayName As String, EmailAddress As String, IsActive As Boolean, OfficePhone As String, UserInitials As String, UserName As String, UserRoleID As Integer?, HasTwoFactor As Boolean, CurrentLocationID As Integer?, IsAccountManager As Boolean) As DAL.Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Create parameters
                parameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("UserInitials", SqlDbType.VarChar, ParameterDirection.Input, UserInitials))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, HasTwoFactor))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("CurrentLocationID", SqlDbType.Int, ParameterDirection.Input, CurrentLocationID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsAccountManager", SqlDbType.Bit, ParameterDirection.Input, IsAccountManager))
                ' Create Save Cache Item
                Dim result As New DAL.Framework.ProcResult
                result.ProcName = "usp_Permissions_SaveDBUser"
                result.RootName = "DBUser"
                result.Parameters = parameters
                ' ProcType marks this result as a save, as opposed to the DELETE set by Delete.
                result.ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE
                ' The hourglass is shown before connecting and hidden in the outer Finally, even
                ' if building the parameters above had thrown.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' No rows are read back; the only output used is the DBUserID parameter.
                    cmd.ExecuteNonQuery()
                    ' The output is read by the name "@DBUserID". A DBNull there becomes an
                    ' exception, so the result is finalised as a failure instead of carrying an
                    ' empty ID.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")
                    result.ReturnValue = cmd.Parameters("@DBUserID").Value
                    result.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, SqlException:=ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Related cache entries are expired inside Finally, so this happens whether
                    ' the save succeeded or failed, before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                ' Success or failure is carried on the result; no exception from the procedure
                ' call reaches the caller.
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Follows the same pattern as Save, with one input parameter and no output read back.
        ''' </summary>
        Public Function Delete(DBUserID As Integer?) As DAL.Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Create parameters
                parameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                ' Create Delete Cache Item
                Dim result As New DAL.Framework.ProcResult
                result.ProcName = "usp_Permissions_DeleteDBUser"
                result.RootName = "DBUser"
                result.Parameters = parameters
                result.ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.DELETE
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_DeleteDBUser), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Success here only means the procedure raised no error; no affected-row count
                    ' is checked.
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, SqlException:=ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' As in Save, related cache entries are expired even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                ' The caller checks the finalised result to learn whether the delete ran.
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
