Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductSelectionItem
    Partial Public Class API
        REM =====================================
        REM MEMORY CACHE OBJECTS
        REM -------------------------------------
        REM These objects are used to save data
        REM from being returned from the server
        REM each time it is requested.
        REM =====================================

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductSelectionItem"
        ''' <summary>
        ''' Used on every cache miss to open a new connection; nothing here changes it after
        ''' construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) (item.CacheItemID = id)).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns an unexpired cached item whose ParentProductID passes ExactMatch against the
        ''' argument, otherwise queries usp_GetProductSelectionItem and caches the result. Each
        ''' distinct argument gets its own item in the same collection.
        ''' </summary>
        Public Function [Get](ByVal Optional ParentProductID as Int32? = Nothing) As CacheItem

            REM =====================================
            REM VARIABLE DEFINITIONS
            REM -------------------------------------
            REM The item to be returned.
            REM =====================================
            Dim _CacheItem As New CacheItem(ParentProductID)
            _CacheItem.ProcName = "usp_GetProductSelectionItem"

            REM =====================================
            REM VARIABLE DEFINITIONS
            REM =====================================
            REM -------------------------------------
            REM These variables are used throughout
            REM the procedure.
            REM =====================================
            REM The name of the node (XML) or table (DataTable)
            REM that contains the data for this object.
            REM =====================================

            _CacheItem.RootName = "ProductSelectionItem"
            _CacheItem.RootDisplayName = "ProductSelectionItem"
            REM =====================================
            REM The last exception (if any) to
            REM occur.
            REM =====================================

            Dim webUserName As String = Nothing

            REM =====================================
            REM UPDATE THE LAST ACTIVITY INDICATOR
            REM -------------------------------------
            REM This will keep the server from
            REM shutting down and/or recycling
            REM application resources.
            REM =====================================
            RENNONOR.LastActivityDateTime = Date.Now

            ' Only a Finally is attached here. Errors from the cleanup loop, the matching or the
            ' settings lookups reach the caller, while errors from the load are caught by the
            ' inner Try.
            Try

                REM =====================================
                REM EXPIRE CACHE THAT HAS EXPIRED
                REM -------------------------------------
                REM =====================================

                REM =====================================
                REM CLEAN UP EXPIRED CACHE
                REM -------------------------------------
                REM =====================================

                If CacheItemList.Any(Function(expired) (expired.ExpiryDateTime <= Date.Now)) Then

                    Dim keptItems As New List(Of CacheItem)
                    Dim takenItem As CacheItem = Nothing

                    While CacheItemList.TryTake(takenItem)
                        If takenItem.ExpiryDateTime > Date.Now Then keptItems.Add(takenItem)
                    End While

                    For Each item In keptItems

                        CacheItemList.Add(item)

                    Next

                End If

                REM =====================================
                REM RETRIEVE CACHE IF EXISTS
                REM -------------------------------------
                REM =====================================

                REM =====================================
                REM GET THE MOST CURRENT CACHE ITEM
                REM =====================================

                For Each ci In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    REM =====================================
                    REM FILTER CONDITIONS
                    REM -------------------------------------
                    REM Loops through available cache to
                    REM determine whether a cache item
                    REM matches the conditions requested.
                    REM =====================================

                    If ci.IsMaxRows Then

                        ' Truncated and complete items are tested the same way, so a truncated
                        ' item is reused as it stands rather than reloaded.
                        If Not ci.ParentProductID.ExactMatch(ParentProductID) Then
                            Continue For
                        End If
                    Else
                        If Not ci.ParentProductID.ExactMatch(ParentProductID) Then
                            Continue For
                        End If
                    End If

                    REM =====================================
                    REM RETURN THIS CACHE ITEM IF EXISTS
                    REM -------------------------------------
                    REM =====================================

                    _CacheItem = ci
                    ' The first match in descending ExpiryDateTime wins. Two concurrent misses for
                    ' the same argument both load and both add, so the collection can hold
                    ' duplicates, and this ordering picks the later one.
                    Exit For

                Next

                REM =====================================
                REM CHECK THAT THE OBJECT WAS FOUND.
                REM -------------------------------------
                REM If not, populate a new cache item
                REM and call the stored proc.
                REM =====================================

                If _CacheItem.MasterData Is Nothing Then

                    REM =====================================
                    REM CREATE NEW CACHE ITEM
                    REM -------------------------------------
                    REM This object was not found in the
                    REM current cache, so we set uo a new
                    REM item and will call the server
                    REM to retrieve its value.
                    REM =====================================

                    _CacheItem.CacheItemID = Date.Now.Ticks
                    ' All three settings are read with the same key, so timeout, lifetime and row
                    ' limit are looked up together.
                    _CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(112)
                    _CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(112)
                    _CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(112)

                    REM =====================================
                    REM CALL THE STORED PROCEDURE
                    REM -------------------------------------
                    REM =====================================

                    REM =====================================
                    REM NEW IMPLEMENTATIONS
                    REM -------------------------------------
                    REM usp_GetProductSelectionItem
                    REM =====================================

                    '*******************************************************

                    Dim conn As New Connection

                    Dim cmd As SqlClient.SqlCommand
                    ' Declared before the inner Try so the Finally can dispose it whether the load
                    ' succeeds or fails.
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    REM =====================================
                    REM RECORD THE START TIME
                    REM =====================================

                    Dim startTicks As Int64 = Date.Now.Ticks

                    REM =====================================
                    REM MAP PARAMETERS
                    REM =====================================

                    _CacheItem.Parameters = _CacheItem.SQLParameters

                    ' Every exception from here on goes to Finalise instead of escaping.
                    ' CacheItemList.Add comes after Fill, so a load that fails before it leaves
                    ' nothing cached for this argument and the next call queries again.
                    Try

                        REM =====================================
                        REM UPDATE THE HOUR GLASS
                        REM -------------------------------------
                        REM Displays the 'working' hourglass
                        REM =====================================
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        REM =====================================
                        REM OPEN THE DATABASE CONNECTION
                        REM =====================================
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes a general Exception carrying ConnectionError,
                            ' so the second Catch records it as a server error rather than a SQL
                            ' error.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        REM =====================================
                        REM CREATE THE COMMAND
                        REM =====================================

                        cmd = New SqlClient.SqlCommand() With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _CacheItem.QueryTimeout,
                            .CommandText = _CacheItem.ProcName
                        }

                        REM =====================================
                        REM ADD THE PARAMETERS
                        REM =====================================

                        cmd.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)

                        REM =====================================
                        REM EXECUTE PROCEDURE
                        REM =====================================

                        adapter.SelectCommand = cmd

                        REM =====================================
                        REM ADD THE DATA
                        REM =====================================

                        dt.BeginLoadData()
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' during the fill. EndLoadData turns them back on and can raise a
                        ' ConstraintException, which the general Catch records.
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        REM =====================================
                        REM IF THERE IS A LIMIT IN PLACE
                        REM SET THE IS MAX ROW PROPERTY
                        REM AND UPDATE THE COUNTER TABLE
                        REM =====================================

                        Dim rowCount As Integer = dt.Rows.Count

                        ' The whole result is read before the limit applies. With MaxRows 200 and
                        ' 350 rows returned, the first 200 are kept and IsMaxRows is set. A
                        ' MaxRows of zero or less with any rows keeps an empty table with the same
                        ' columns.
                        If rowCount > _CacheItem.MaxRows Then
                            _CacheItem.IsMaxRows = True
                            dt = If(_CacheItem.MaxRows > 0, dt.AsEnumerable.Take(_CacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        REM =====================================
                        REM ATTACH THE DATA TABLE TO THE CACHE ITEM
                        REM =====================================

                        _CacheItem.MasterData = dt

                        REM =====================================
                        REM ADD CACHE ITEM TO THE CACHE TABLE
                        REM =====================================

                        CacheItemList.Add(_CacheItem)

                        REM =====================================
                        REM FINALISE THIS PROCESS
                        REM =====================================

                        _CacheItem.Finalise(webUserName, startTicks)

                    Catch sqlEx As SqlException
                        REM =====================================
                        REM FINALISE THIS PROCESS
                        REM -------------------------------------
                        REM With a sql exception error
                        REM =====================================

                        _CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)

                    Catch ex As Exception
                        REM =====================================
                        REM FINALISE THIS PROCESS
                        REM -------------------------------------
                        REM With a server error
                        REM =====================================

                        _CacheItem.Finalise(webUserName, startTicks, Nothing, ex)

                    Finally
                        REM =====================================
                        REM CLOSE THE DATABASE CONNECTION
                        REM =====================================
                        If Not conn Is Nothing Then conn.CloseConn()
                        ' The DataTable is not disposed here; on success it stays attached to the
                        ' cached item as MasterData.
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' Failed loads return here, before the max-rows handler runs.
                    If Not _CacheItem.Success Then
                        REM =====================================
                        REM EXIT THE PROCESS
                        REM -------------------------------------
                        REM CacheItem.Finalise will handle the
                        REM population of both the return value and
                        REM any user messaging.
                        REM =====================================
                        Return _CacheItem
                    End If

                    '*******************************************************

                End If

                REM =====================================
                REM PROCESS RETURN VALUES
                REM -------------------------------------
                REM By this point, we have created a new
                REM cache item or found one that 
                REM satisfies the conditions requested.
                REM =====================================

                REM =====================================
                REM IF THERE IS A LIMIT IN PLACE
                REM SET THE IS MAX ROW PROPERTY
                REM AND UPDATE THE COUNTER TABLE
                REM =====================================

                If _CacheItem.IsMaxRows Then
                    ' Runs on every return of a truncated item, cache hits included, not only on
                    ' the load that truncated it.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(_CacheItem)
                End If

                ' This is the same instance held in CacheItemList, so changes a caller makes to it
                ' or its MasterData are seen by later callers with the same ParentProductID until
                ' it expires.
                Return _CacheItem

            REM =====================================
            REM REMOVE THE HOUR GLASS
            REM =====================================
            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' called.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

End Class
End Namespace
