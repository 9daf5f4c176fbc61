' Reads, saves and deletes client price records through stored procedures, and keeps read results
' in an in-memory cache owned by each API instance. Get first drops expired items from
' CacheItemList and then reuses a cached item whose ClientPriceID matches. Only on a miss does it
' open a connection, fill a DataTable, trim it to the configured row limit and add it to the
' cache. Save and Delete run their procedures directly, then call CacheExpiry so that related
' cached reads are expired. Database failures in Get, Save and Delete are recorded through
' Finalise on the returned object rather than thrown, and the hourglass callbacks surround the
' database work.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.ClientPrice
    Public Class API
        ''' <summary>
        ''' Server, database, user name and password passed to OpenConn by every database call in
        ''' this class.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cache shared by all Get calls on this instance. Get replaces the whole collection when
        ''' it removes expired items, so code still holding the old reference keeps seeing stale
        ''' items.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientPrice"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Starts with an empty cache; nothing is loaded until the first Get call misses.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
            Me.CacheItemList = New BlockingCollection(Of CacheItem)
        End Sub

        ''' <summary>
        ''' Returns the cached item for this ClientPriceID when one is still cached, otherwise
        ''' queries usp_GetClientPrice and caches the result. The returned object is the cached
        ''' instance itself, so changes a caller makes to it are seen by later Get calls that hit
        ''' the same entry.
        ''' </summary>
        Public Function [Get](Optional ClientPriceID As Integer? = Nothing) As CacheItem
            Dim cacheItem As New CacheItem(ClientPriceID)

            'Step 1) Set proc info
            cacheItem.ProcName = "usp_GetClientPrice"
            cacheItem.RootName = "ClientPrice"
            cacheItem.RootDisplayName = "ClientPrice"

            ' Stays Nothing and is passed to Finalise as the user name on every path.
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            ' This outer Try only guarantees that the hourglass is hidden. Exceptions from the
            ' cache steps are not caught here and reach the caller.
            Try
                'Step 2) Expire/remove outdated cache
                For Each item As CacheItem In (From item1 As CacheItem In Me.CacheItemList Where item1.ExpiryDateTime <= DateTime.Now)
                    ' Each expired item rebuilds the list from the current collection minus that
                    ' item, while the loop keeps enumerating the collection it started on.
                    ' Example: with three cached items, two of them expired, the list is rebuilt
                    ' twice and ends holding one item.
                    Me.CacheItemList = New BlockingCollection(Of CacheItem)(New ConcurrentQueue(Of CacheItem)(From item2 As CacheItem In Me.CacheItemList Where item2 IsNot item))
                Next

                'Step 3) Determine if cache exists
                For Each item As CacheItem In (From item1 As CacheItem In Me.CacheItemList Order By item1.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        ' Items are matched on ClientPriceID alone through ExactMatch, and
                        ' truncated (IsMaxRows) items are reused like complete ones. Because the
                        ' loop orders by expiry descending, the most recently cached match wins.
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                'Step 4) Run Db code if cache does not exist
                If cacheItem.MasterData Is Nothing Then

                    'Step 4A) Initialise new cache/params
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' CacheItemID was just set to the current tick count, which CacheExists later
                    ' looks up. Timeout, expiry and row limit come from per-procedure settings
                    ' keyed by usp_GetClientPrice, so each miss reads the current values.
                    cacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice)
                    cacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice)
                    cacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice)

                    'Step 4B Config objects/Start Time
                    Dim conn As New Framework.Connection
                    Dim sqlCommand As System.Data.SqlClient.SqlCommand
                    Dim adapter As New System.Data.SqlClient.SqlDataAdapter
                    Dim table As New System.Data.DataTable
                    ' Taken before the connection opens, so the time passed to Finalise covers
                    ' connecting, querying and trimming.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    'Step 4C) Set proc Params
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        'Step 4D) Execute DAL code
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception carrying ConnectionError, so it is
                        ' reported through the generic Finalise path below.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        sqlCommand = New System.Data.SqlClient.SqlCommand
                        With sqlCommand
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = cacheItem.QueryTimeout
                            .CommandText = cacheItem.ProcName
                            .Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        End With
                        adapter.SelectCommand = sqlCommand
                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while Fill loads rows; EndLoadData restores them.
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        ' Example: with MaxRows 500 and 750 rows returned, the first 500 rows are
                        ' kept and IsMaxRows is set, which later triggers HandleDALIsMaxRows.
                        If table.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            table = (From row In table Take cacheItem.MaxRows).CopyToDataTable
                        End If
                        cacheItem.MasterData = table

                        ' Only reached after a successful fill, so failed queries are never
                        ' cached. The item is added before Finalise runs.
                        Me.CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(webUserName, startTicks)

                    Catch ex As SqlClient.SqlException
                        cacheItem.Finalise(webUserName, startTicks, , , ex)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, startTicks, , ex)
                    Finally
                        ' Runs on success and failure alike. The adapter is disposed, but the
                        ' filled table lives on in the cache item.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed query returns the item in the state Finalise left it, which skips
                    ' the max-rows handler.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If 'If cacheItem.MasterData Is Nothing Then

                'Post Db tasks
                If cacheItem.IsMaxRows Then
                    ' Also runs on cache hits, so a truncated cached item triggers the handler
                    ' every time it is returned. The ?. operator skips the call when no handler is
                    ' set.
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                'Return master copy of data to caller
                Return cacheItem

            Finally
                ' Runs on every exit from Get, including cache hits where ShowDALHourGlass was
                ' never invoked.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_SaveClientPrice with the given values and returns a ProcResult whose
        ''' ReturnValue is the ClientPriceID the procedure writes back. Failures, including a
        ''' missing returned ID, are recorded through Finalise instead of being thrown.
        ''' </summary>
        Public Function Save(ByVal ClientID As Integer?, ByVal ClientPriceID As Integer?, ByVal ClientResalePrice As Decimal?, ByVal ItemPrice As Decimal?, ByVal ProductID As Integer?, ByVal RefNo As String) As Framework.ProcResult

            'Step 1) Config objects
            Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)

            'Step 2) Set proc info
            Dim procResult As New Framework.ProcResult 'In: ClientID, ClientPriceID, ClientResalePrice, ItemPrice, ProductID, RefNo : Out: ClientPriceID
            procResult.ProcName = "usp_SaveClientPrice"
            procResult.RootName = "ClientPrice"
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Step 3) Set proc Params
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                ' InputOutput: the caller's ClientPriceID goes in, and the procedure's value comes
                ' back in the same parameter, which is read after ExecuteNonQuery.
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientResalePrice", SqlDbType.Money, ParameterDirection.Input, ClientResalePrice))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("RefNo", SqlDbType.VarChar, ParameterDirection.Input, RefNo))
                procResult.Parameters = parameters
                procResult.ProcType = DAL.Constants.Enums.ProcType.SAVE

                ' Shown before connecting; the outer Finally hides it even if opening the
                ' connection fails.
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                'Step 4) Execute DAL Code
                Dim conn As New Framework.Connection
                Dim cmd As System.Data.SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' The timeout comes from the usp_SaveClientPrice setting, since no cache
                        ' item is involved in saves.
                        .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientPrice)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(parameters.ToArray)
                        .ExecuteNonQuery()
                        ' A DBNull output counts as failure even though the procedure ran. The
                        ' thrown exception is caught below and passed to Finalise.
                        If .Parameters("@ClientPriceID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for ClientPriceID")
                        Else
                            procResult.ReturnValue = .Parameters("@ClientPriceID").Value
                        End If
                    End With
                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Runs whether the save succeeded or failed, so related cached reads are
                    ' expired even after an error, and before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'Return result of saved data to caller
                Return procResult
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_DeleteClientPrice for one ClientPriceID. Unlike Save, it reads no output value,
        ''' so success means only that the procedure ran without an exception.
        ''' </summary>
        Public Function Delete(ByVal ClientPriceID As Integer?) As Framework.ProcResult

            'Step 1) Config objects
            Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)

            'Step 2) Set proc info
            Dim procResult As New Framework.ProcResult 'In: ClientPriceID
            procResult.ProcName = "usp_DeleteClientPrice"
            procResult.RootName = "ClientPrice"
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Step 3) Set proc Params
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID))
                procResult.Parameters = parameters
                procResult.ProcType = DAL.Constants.Enums.ProcType.DELETE

                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                'Step 4) Execute DAL code
                Dim conn As New Framework.Connection
                Dim cmd As System.Data.SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientPrice)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(parameters.ToArray)
                        .ExecuteNonQuery()
                    End With
                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Expires related cache on success and failure alike, before the connection is
                    ' closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'Return result of delete to caller
                Return procResult
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
