' Serves permission rows through an in-memory cache keyed by user role, calling
' usp_Permissions_GetPermissions only when no live cached entry fits the requested role. Get drops
' expired entries and picks a reusable one. On a miss it fills a DataTable, caps it at MaxRows,
' adds it to CacheItemList and lets Finalise record the outcome. A successful call returns
' ApplyLinq's new item, whose rows are a copy filtered to the requested role.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Permissions
''' <summary>
''' Permissions table/stored-procedure access interface.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance; Get adds an entry only after setting its
    ''' MasterData.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Permissions"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <returns>TRUE, if the cached object exists.><param name="id">The request ID.</param></returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <returns>Returns the cached object if it exists,
    ''' otherwise queries data from the database, inserts into cache and returns the object.
    ''' </returns>
    Public Function [Get](Optional ByVal UserRoleID As Integer? = Nothing) As CacheItem
        ' A Nothing role, the default, keeps every row in ApplyLinq. MasterData stays Nothing
        ' unless a cached entry replaces this item.
        Dim requestCacheItem As New CacheItem(UserRoleID)
        requestCacheItem.ProcName = "usp_Permissions_GetPermissions"
        requestCacheItem.RootName = "Permissions"
        requestCacheItem.RootDisplayName = "Permissions"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Runs once for each entry present at the start, but stops early if TryTake finds
            ' nothing to take, for example when another call has removed entries in the meantime.
            For pass As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If Not CacheItemList.TryTake(item) Then Exit For
                ' Date.Now is read for each entry, so each is judged against the moment it is
                ' checked.
                If item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Entries are tried latest expiry first, and the first one that fits wins.
            For Each cacheItemX As CacheItem In
                (From ci In CacheItemList
                 Order By ci.ExpiryDateTime Descending)
                If cacheItemX.IsMaxRows Then
                    ' A truncated entry is missing the rows past MaxRows, so it is reused only
                    ' when ExactMatch accepts the cached and requested role.
                    If ExactMatch(cacheItemX.UserRoleID, UserRoleID) Then
                        requestCacheItem = cacheItemX
                        Exit For
                    End If
                Else
                    ' A full entry fetched for all roles (Nothing) fits any request, since
                    ' ApplyLinq narrows by role later. One fetched for a role fits only when
                    ' ExactMatch accepts the requested role. For example, a cached Nothing entry
                    ' serves a request for role 5.
                    If cacheItemX.UserRoleID IsNot Nothing AndAlso ExactMatch(cacheItemX.UserRoleID, UserRoleID) = False Then
                        Continue For
                    End If
                    requestCacheItem = cacheItemX
                    Exit For
                End If
            Next

            If requestCacheItem.MasterData Is Nothing Then
                ' The tick count becomes the ID that CacheExists looks up.
                requestCacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are read per procedure through
                ' RENNONOR.DataLayer.
                requestCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)
                requestCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)
                requestCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)
                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim responseDataTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' The stored parameters and the command's parameters are separate objects, because
                ' SQLParameters builds a new list on every read.
                requestCacheItem.Parameters = requestCacheItem.SQLParameters
                Try
                    ' The hourglass is shown only when the database is queried.
                    If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                         .CommandType = CommandType.StoredProcedure,
                                                         .CommandTimeout = requestCacheItem.QueryTimeout,
                                                         .CommandText = requestCacheItem.ProcName}
                    cmd.Parameters.AddRange(requestCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    responseDataTable.BeginLoadData()
                    adapter.Fill(responseDataTable)
                    responseDataTable.EndLoadData()
                    Dim rowCount As Integer = responseDataTable.Rows.Count

                    ' For example, MaxRows 200 with 250 rows keeps the first 200 and sets
                    ' IsMaxRows, while MaxRows 0 keeps only the columns.
                    If rowCount > requestCacheItem.MaxRows Then
                        requestCacheItem.IsMaxRows = True
                        responseDataTable = If(requestCacheItem.MaxRows > 0, responseDataTable.AsEnumerable.Take(requestCacheItem.MaxRows).CopyToDataTable, responseDataTable.Clone())
                    End If

                    requestCacheItem.MasterData = responseDataTable
                    ' The entry is cached before Finalise runs.
                    CacheItemList.Add(requestCacheItem)
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              Nothing,
                                              Nothing,
                                              False)

                Catch sqlEx As SqlClient.SqlException
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              Nothing,
                                              sqlEx,
                                              False)
                Catch ex As Exception
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              ex,
                                              Nothing,
                                              False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed request returns unfiltered, skipping both the row-cap handler and
                ' ApplyLinq.
                If Not requestCacheItem.Success Then Return requestCacheItem
            End If

            ' When a handler is set, it runs for truncated entries, whether fresh or cached.
            If requestCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(requestCacheItem)

            ' Returns a copy filtered by role, leaving the cached table whole.
            Return requestCacheItem.ApplyLinq(UserRoleID)
        Finally
            ' Hide runs on every exit, including hits where Show never ran.
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
        End Try
    End Function

End Class
End Namespace
