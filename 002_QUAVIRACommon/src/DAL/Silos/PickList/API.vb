' Reads, saves and deletes pick lists through stored procedures, and keeps read results in an
' in-memory cache. Get first drops expired cache entries, then reuses a cached entry whose
' PickListID matches exactly. Only when no entry matches does it run usp_GetPickList, trim the
' rows to the configured MaxRows and add the new entry to CacheItemList. Save and Delete run their
' procedures directly and then, on success or failure, clear the PickList cache and related caches
' through CacheExpiry, so later Get calls read the database again. Each public call stamps
' RENNONOR.LastActivityDateTime and hides the DAL hourglass in an outer Finally.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Reflection
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PickList

    'Silo: PickList
    '***************************************************************************************
    Public Class API

        ''' <summary>
        ''' Connection details passed to OpenConn, which opens a new Connection on every database
        ''' call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Get adds entries here only after a successful fill, and the CacheExpiry classes clear
        ''' RENNONOR.DataLayer.PickList.CacheItemList wholesale. BlockingCollection lets the purge
        ''' loop's TryTake/Add and those clears work on one thread-safe collection.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PickList"


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Compared against CacheItemID, which Get sets from Date.Now.Ticks when it creates
                ' a fresh entry.
                Dim checkItem = CacheItemList.Where(Function(item) item.CacheItemID = id)
                Return (checkItem.Any())
            End Get
        End Property

        ''' <summary>
        ''' Returns either a cached CacheItem or a freshly loaded one. When the database call fails,
        ''' the new item is returned straight after Finalise without being cached and without
        ''' calling HandleDALIsMaxRows.
        ''' </summary>
        Public Function [Get](Optional PickListID As Integer? = Nothing) As CacheItem

            'Init
            '=====
            Dim itemCache As CacheItem = New CacheItem(PickListID)
            ' ProcName becomes the command text of the lookup, and RootName/RootDisplayName travel
            ' with the returned item.
            itemCache.ProcName = "usp_GetPickList"
            itemCache.RootName = "PickList"
            itemCache.RootDisplayName = "PickList"
            ' Stays Nothing and is passed to every Finalise call.
            Dim webUserName As String = Nothing

            'Set the last API activity timestamp (for app IFDLE operations e.g. @Version back office checking)
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try/Finally makes HideDALHourGlass run on every exit path, including the
            ' early Return after a failed lookup.
            Try

                'Check for and remove expired entries
                '-------------------------------------
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once at the start, so each pass takes that many
                    ' entries from the head and re-adds only those whose ExpiryDateTime is still
                    ' in the future. For example, with 3 entries of which 1 has expired, there are
                    ' 3 takes and 2 adds, leaving Count at 2. A failed TryTake adds nothing.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next


                'Check if an identical call has already been made and is cached. If so, use it.
                '-----------------------------------------------------------------------------
                For Each item In (From cacheEntry In CacheItemList Order By cacheEntry.ExpiryDateTime Descending)
                    ' Entries are scanned newest-expiry first, so the first match is the most
                    ' recently cached one. Both branches accept an entry whose PickListID exactly
                    ' matches the argument.
                    If item.IsMaxRows Then 'Can service any call for these parameters regardless of if rows are maxed
                        If GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
                            ' Replacing the fresh item with the cached one, whose MasterData is
                            ' already set, makes the lookup block below skip the database.
                            itemCache = item
                            Exit For
                        End If
                    Else 'Can service call for these parameters only if the rows are requested at the same MaxRows cache level (and not maxed)
                        If GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
                            itemCache = item
                            Exit For
                        End If
                    End If
                Next


                'Perform a fresh lookup only if nothing cached was identified above
                '------------------------------------------------------------------
                If itemCache.MasterData Is Nothing Then

                    'Set datalayer parameters
                    itemCache.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit come from the data layer's
                    ' per-procedure settings for usp_GetPickList.
                    itemCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickList)
                    itemCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickList)
                    itemCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickList)


                    'Do lookup
                    '=========
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on every read, so the command gets different
                    ' SqlParameter objects from those recorded in Parameters. A SqlParameter can
                    ' belong to only one command's collection at a time.
                    itemCache.Parameters = itemCache.SQLParameters
                    Try
                        ' The hourglass is shown only when a database lookup is about to happen,
                        ' and the outer Finally hides it.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an Exception carrying ConnectionError, which the
                        ' general Catch hands to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = itemCache.QueryTimeout, .CommandText = itemCache.ProcName}
                        cmd.Parameters.AddRange(itemCache.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' BeginLoadData/EndLoadData suspend notifications, index maintenance and
                        ' constraints while Fill loads the rows.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()


                        'Assign max rows state, and if the rows count is greater than MaxRows shrink the result set to MaxRows
                        '-----------------------------------------------------------------------------------------------------
                        If dt.Rows.Count > itemCache.MaxRows Then
                            ' For example, with MaxRows 500 and 620 rows returned, 500 rows are
                            ' kept and IsMaxRows is set. With MaxRows 0, an empty table with the
                            ' same columns is kept.
                            itemCache.IsMaxRows = True
                            ' CopyToDataTable throws on an empty sequence. Here Rows.Count exceeds
                            ' a positive MaxRows, so Take always yields at least one row.
                            dt = If(itemCache.MaxRows > 0, dt.AsEnumerable.Take(itemCache.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        ' MasterData is set before the item is added, so any entry the match loop
                        ' can find already has data. This is what lets the Is Nothing test tell
                        ' cached results from new ones.
                        itemCache.MasterData = dt
                        CacheItemList.Add(itemCache) 'Add all cache to cache list
                        itemCache.Finalise(webUserName, startTicks)

                    Catch sqlEx As SqlException
                        ' On failure the item was never added to CacheItemList, so the next Get
                        ' with the same PickListID tries the database again.
                        itemCache.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                    Catch ex As Exception
                        itemCache.Finalise(webUserName, startTicks, exception:=ex)
                    Finally
                        ' The connection is closed and disposed, and the adapter disposed, on
                        ' success and on failure alike.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'Successful? Return the result
                    '------------------------------
                    If Not itemCache.Success Then Return itemCache

                End If


                'Trim to MaxRows if required. If the cache MaxRows value is greater than the top level MaxRows value, the cache MaxRows will break out of this method early and continue flowing down to the other end APIs 
                '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                If itemCache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(itemCache)

                'Return the result
                '------------------
                Return itemCache

            Finally
                ' Runs even when a cached result was returned and the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' PickListID is sent as InputOutput, and the value the procedure writes back becomes
        ''' ProcResult.ReturnValue.
        ''' </summary>
        Public Function Save(FromLocationID As Integer?, PickListID As Integer?, PopulateWithSuggestion As Boolean, StockTypeID As Integer?, ToLocationID As Integer?, Notes As String) As ProcResult

            'Init
            '=====
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            'Set the last API activity timestamp (for app IFDLE operations e.g. @Version back office checking)
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try/Finally guarantees HideDALHourGlass runs however the method leaves.
            Try
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="FromLocationID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=FromLocationID))
                ' InputOutput so the procedure can return the PickListID it saved.
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="PickListID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.InputOutput, value:=PickListID))
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="PopulateWithSuggestion", sqlType:=SqlDbType.Bit, direction:=ParameterDirection.Input, value:=PopulateWithSuggestion))
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="StockTypeID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="ToLocationID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=ToLocationID))
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="Notes", sqlType:=SqlDbType.VarChar, direction:=ParameterDirection.Input, value:=Notes))


                'Set the ProcResult
                '===================
                Dim ProcResult As New ProcResult With {.ProcName = "usp_SavePickList", .RootName = "PickList", .Parameters = parameters, .ProcType = ProcType.SAVE}


                'Execute the save procedure
                '==========================
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    ' The timeout comes from the per-procedure setting for usp_SavePickList.
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePickList), .CommandText = ProcResult.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    'Returned Dataset validation
                    '============================
                    If cmd.Parameters("@PickListID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PickListID")
                    ' The lookup by "@PickListID" relies on the parameter built from fieldName
                    ' "PickListID" carrying that name. A DBNull result is raised as an Exception
                    ' and reported through the general Catch.
                    ProcResult.ReturnValue = cmd.Parameters("@PickListID").Value

                    ProcResult.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ProcResult.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                Catch ex As Exception
                    ProcResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Runs inside Finally, so dependent caches are cleared even when the save
                    ' failed or raised an exception.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'Return the result
                '------------------
                Return ProcResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Sends only PickListID as input and reads nothing back. The outcome is whatever Finalise
        ''' records on the ProcResult.
        ''' </summary>
        Public Function Delete(PickListID As Integer?) As ProcResult

            'Init
            '=====
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            'Set the last API activity timestamp (for app IFDLE operations e.g. @Version back office checking)
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="PickListID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=PickListID))


                'Set the ProcResult
                '===================
                Dim ProcResult As New ProcResult With {.ProcName = "usp_DeletePickList", .RootName = "PickList", .Parameters = parameters, .ProcType = ProcType.DELETE}

                'Execute the Save SP
                '===================
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeletePickList), .CommandText = ProcResult.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    'Returned Dataset validation
                    '===========================
                    ProcResult.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ProcResult.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                Catch ex As Exception
                    ProcResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Clears the same caches whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'Return the result
                '------------------
                Return ProcResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

Namespace DAL.Silos.PickList


    'CacheExpiry
    '************
    Public Class CacheExpiry


        ''' <summary>
        ''' Clears the Movement, PickList, PickList_List and PickListItem caches, so any Get on
        ''' those silos after a save goes to the database.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear
            RENNONOR.DataLayer.PickList.CacheItemList.Clear
            RENNONOR.DataLayer.PickList_List.CacheItemList.Clear
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
        End Sub

        ''' <summary>
        ''' Clears the same four caches as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear
            RENNONOR.DataLayer.PickList.CacheItemList.Clear
            RENNONOR.DataLayer.PickList_List.CacheItemList.Clear
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
        End Sub

    End Class


    'CacheItem
    '**********
    Public Class CacheItem : Inherits Framework.CacheItem


        ''' <summary>
        ''' The only key used to match cached entries in Get and the only parameter sent to
        ''' usp_GetPickList.
        ''' </summary>
        Public Property PickListID As Integer?


        ''' <summary>
        ''' Overloads hides the base member of the same name. Each read builds a new list with new
        ''' SqlParameter objects.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="PickListID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=PickListID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies the SqlParameter objects produced by a fresh read of SQLParameters into another
        ''' new list.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves PickListID as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(PickListID As Integer?)
            Me.PickListID = PickListID
        End Sub

    End Class


    'Fields
    '*******
    Public Module Fields

        ''' <summary>
        ''' Upper-case column names, each value equal to its own field name.
        ''' </summary>
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public FROMLOCATIONID As String = "FROMLOCATIONID"
        Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
        Public PICKLISTID As String = "PICKLISTID"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public SUBTITLETEXT As String = "SUBTITLETEXT"
        Public TOLOCATIONID As String = "TOLOCATIONID"
        Public ISFROMLOCATIONUNIT As String = "ISFROMLOCATIONUNIT"
        Public ISTOLOCATIONUNIT As String = "ISTOLOCATIONUNIT"
        Public NOTES As String = "NOTES"

    End Module

End Namespace
