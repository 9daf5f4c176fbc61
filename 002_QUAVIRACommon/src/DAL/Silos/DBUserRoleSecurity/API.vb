Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.DBUserRoleSecurity
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Cache Fields and CacheExists indexer"
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Get "
        Public Function [Get](Optional UserRoleSecurityID As Integer? = Nothing) As CacheItem

            ' This starts with no MasterData; if no cached item is chosen below, that is the
            ' signal to load from the database.
            Dim useFromCache As CacheItem = New CacheItem(UserRoleSecurityID) With {.ProcName = "usp_Permissions_GetDBUserRoleSecurity", .RootName = "DBUserRoleSecurity", .RootDisplayName = "DBUserRoleSecurity"}

            Dim webUserName As String

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Clear down expired cache
                Dim takenItem As CacheItem = Nothing
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                '****************************************
                '* .Get with no ID it selects the first Record in Cache
                ' or gets the first record from DB if not in Cache 
                '* .Get with an ID it selects the record with the specified ID if the ID is in Cache
                ' or gets the record with the specified ID from DB if not in Cache 
                '****************************************

                ' Check whether we already have a Cache item then use the first or specific cache item
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' Items are scanned newest expiry first, so the latest matching item wins.
                    ' Both branches take the first item whose ID passes GeneralHelpers.ExactMatch.
                    If item.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(item.UserRoleSecurityID, UserRoleSecurityID) Then

                            useFromCache = item

                            Exit For

                        End If

                    Else

                        If Not GeneralHelpers.ExactMatch(item.UserRoleSecurityID, UserRoleSecurityID) Then Continue For

                        useFromCache = item

                        Exit For

                    End If


                Next

                ' Reached with MasterData still Nothing only when no cached item matched.
                If useFromCache.MasterData Is Nothing Then

                    ' Ticks serve as the ID that CacheExists looks up. Two loads in the same tick
                    ' would share an ID, and CacheExists still reports True for it.
                    useFromCache.CacheItemID = DateTime.Now.Ticks
                    useFromCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    useFromCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    useFromCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)

                    ' New connection
                    Dim conn As Connection = New Connection()

                    Dim cmd As SqlCommand

                    Dim adapter As SqlDataAdapter = New SqlDataAdapter()

                    Dim dt As DataTable = New DataTable

                    ' Set to current date time
                    Dim startTicks As Long = DateTime.Now.Ticks

                    useFromCache.Parameters = useFromCache.SQLParameters

                    Try

                        'Show Mouse Hour Glass Effect
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open Connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        'Create Command
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = useFromCache.QueryTimeout, .CommandText = useFromCache.ProcName}

                        'add parameters
                        cmd.Parameters.AddRange(useFromCache.SQLParameters.ToArray)

                        'Set up the adapter to transfer data between SQL server and the data table
                        adapter.SelectCommand = cmd

                        'start load data into datatable
                        dt.BeginLoadData()

                        ' Add rows to the data table.
                        adapter.Fill(dt)

                        'end load data
                        dt.EndLoadData()

                        'If result is greater than Max rows then resize
                        If dt.Rows.Count > useFromCache.MaxRows Then

                            ' If MaxRows is Nothing, the count comparison above is not True, so
                            ' nothing is cut. Example: MaxRows 500 with 750 rows keeps the first
                            ' 500 and flags IsMaxRows. MaxRows 0 keeps an empty table with the
                            ' same columns.
                            useFromCache.IsMaxRows = True
                            dt = If(useFromCache.MaxRows.Value > 0, dt.AsEnumerable.Take(useFromCache.MaxRows.Value).CopyToDataTable(), dt.Clone())

                        End If

                        ' Only a fill that completed gets here, so a failed load never enters the
                        ' cache.
                        useFromCache.MasterData = dt

                        'Add to list
                        CacheItemList.Add(useFromCache)

                        useFromCache.Finalise(webUserName, startTicks)

                    Catch ex As SqlException

                        useFromCache.Finalise(webUserName, startTicks, , , ex)

                    Catch ex As Exception

                        useFromCache.Finalise(webUserName, startTicks, , ex)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed load returns here, before the max-rows handler runs.
                    If Not useFromCache.Success Then Return useFromCache

                End If

                ' This runs for cache hits as well as fresh loads, so the handler fires each time
                ' a truncated item is served.
                If useFromCache.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(useFromCache)
                End If

                Return useFromCache

            Finally

                ' The hourglass is shown only on the database path but hidden on every return.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

#Region "Save"
        Public Function Save(
                            ByVal PermissionTypeID As Integer?,
                            ByVal UserRoleSecurityID As Integer?
        ) As ProcResult

            Dim parameters As New List(Of SqlParameter)

            Dim webUserName As String

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Add Parameters
                parameters.Add(ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, PermissionTypeID))
                ' InputOutput lets the procedure write the resulting ID back, and it is read after
                ' execution.
                parameters.Add(ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleSecurityID))

                Dim procResult As New ProcResult() With {.ProcName = "usp_Permissions_SaveDBUserRoleSecurity", .RootName = "DBUserRoleSecurity", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection()

                Dim cmd As SqlCommand
                Dim startTicks = Date.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    'onto processing
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserRoleSecurity), .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' CType on DBNull would throw a cast error, so an empty output gets a clear
                    ' message instead.
                    If cmd.Parameters("@UserRoleSecurityID").Value Is DBNull.Value Then Throw New Exception("No value was returned for UserRoleSecurityID")
                    procResult.ReturnValue = CType(cmd.Parameters("@UserRoleSecurityID").Value, Integer)

                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlException

                    procResult.Finalise(webUserName, startTicks, , , ex)

                Catch ex As Exception

                    procResult.Finalise(webUserName, startTicks, , ex)

                Finally
                    ' Runs in Finally, so save-related caches are expired even when the save
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

    End Class
End Namespace
