' Reads, saves and deletes client price groups through stored procedures, and keeps read results
' in an in-memory cache that all calls on one API instance share. Get first drops expired cache
' entries, then reuses a matching entry or loads a new one from the database, cutting it to a
' configured row limit before caching it. Save and Delete run their procedures on a new connection
' and expire related caches afterwards, whether or not the call succeeded. Each public call stamps
' the last-activity time and signals the hourglass hooks, and database errors are recorded through
' Finalise on the returned object instead of being thrown.
Imports System.ComponentModel

Namespace DAL.Silos.ClientPriceGroup
Public Class API
    ''' <summary>
    ''' OpenConn receives this server, database, user name and password on every database call this
    ''' instance makes.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Get uses this shared store. An entry loaded by one call is found by later calls with
    ''' matching IDs until its ExpiryDateTime passes, and the next Get then drops it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPriceGroup"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. The ids
    ''' come from Date.Now.Ticks when an item is filled.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Serves the request from the cache when an entry fits, and otherwise loads it through
    ''' usp_GetClientPriceGroup. In both cases the chosen item is passed through ApplyLinq with the
    ''' requested group ID before it is returned.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing, Optional ClientPriceGroupID As Integer? = Nothing) As CacheItem
        Dim cacheItem As New CacheItem(ClientID, ClientPriceGroupID)

        'Define:
        cacheItem.ProcName = "usp_GetClientPriceGroup"
        cacheItem.RootName = "ClientPriceGroup"
        cacheItem.RootDisplayName = "ClientPriceGroup"

        Dim webUserName As String = Nothing
        Global.QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Cache cleanup - expired items:
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once.
                ' Live items go back in and expired ones are left out. BlockingCollection is
                ' backed by a queue by default, so a re-added item lands behind the items not yet
                ' visited and is not checked twice.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Cache lookup:
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Entries with the latest expiry are tried first. A truncated entry holds only
                ' part of its rows, so it is reused only when both the client ID and the group ID
                ' match the request exactly.
                If item.IsMaxRows Then
                    If Global.QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                       Global.QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' A complete entry must match the client, but an entry loaded with no group ID
                    ' is accepted for any requested group. For example, an entry for client 7 with
                    ' a null group ID serves a request for client 7, group 3.
                    If Not Global.QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                    If item.ClientPriceGroupID IsNot Nothing AndAlso
                       Not Global.QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientPriceGroupID, ClientPriceGroupID) Then
                        Continue For
                    End If

                    cacheItem = item
                    Exit For
                End If
            Next

            'Data processing:
            If cacheItem.MasterData Is Nothing Then
                ' MasterData is still Nothing only when no cached entry was chosen. The tick count
                ' gives the new entry its ID. The timeout, expiry and row limit all come from the
                ' settings for usp_GetClientPriceGroup.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceGroup)
                cacheItem.CacheExpiryMins = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceGroup)
                cacheItem.MaxRows = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceGroup)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters 'Set cacheitem params explicitly

                Try
                    Global.QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so that it reaches the generic
                    ' Catch below and is recorded by Finalise like any other failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Integer = dt.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and IsMaxRows is set. If MaxRows is 0 or less, an empty table with the
                    ' same columns is kept.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If
                    cacheItem.MasterData = dt
                    ' This line is reached only after a successful fill, so failed loads never
                    ' enter the cache. When the limit was hit, the stored table is the truncated
                    ' one.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(webUserName, startTicks, , , )
                Catch sqlEx As SqlClient.SqlException
                    cacheItem.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, startTicks, , ex)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' On failure the item is returned without ApplyLinq or the max-rows handler, and
                ' it carries the error that Finalise recorded.
                If Not cacheItem.Success Then Return cacheItem
            End If

            ' This runs for truncated items whether they came from the cache or were just loaded.
            If cacheItem.IsMaxRows Then Global.QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem.ApplyLinq(ClientPriceGroupID)
        Finally
            ' This runs on every exit, including cache hits where ShowDALHourGlass was never
            ' invoked.
            Global.QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' The ID is passed as InputOutput, so the procedure can send back the ID of the saved row,
    ''' which becomes ReturnValue. A missing returned ID is recorded through Finalise like any other
    ''' error.
    ''' </summary>
    Public Function Save(ClientPriceGroupId As Integer?, ClientPriceGroupName As String) As Framework.ProcResult
        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        Global.QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Parameters:
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupId", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceGroupId))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupName", SqlDbType.VarChar, ParameterDirection.Input, ClientPriceGroupName))

            'Result object:
            Dim procResult As Framework.ProcResult = New Framework.ProcResult With {
            .ProcName = "usp_SaveClientPriceGroup",
            .RootName = "ClientPriceGroup",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.SAVE
        }

            'Execute stored procedure:
            Global.QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientPriceGroup), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(Parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' The lookup depends on the parameter created above carrying the name
                ' "@ClientPriceGroupId". A DBNull result is raised here so that it reaches the
                ' generic Catch.
                If cmd.Parameters("@ClientPriceGroupId").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientPriceGroupId")
                procResult.ReturnValue = DirectCast(cmd.Parameters("@ClientPriceGroupId").Value, Integer?)
                procResult.Finalise(webUserName, startTicks,,,)
            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks,,, sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks,, ex)
            Finally
                ' This runs whether or not the procedure succeeded, so related caches are expired
                ' even after a failed save.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            Global.QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same connection handling, timing and error recording as Save, but reads no value
    ''' back.
    ''' </summary>
    Public Function Delete(ClientPriceGroupID As Integer?) As Framework.ProcResult
        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        Global.QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Parameters:
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))

            'Result object:
            Dim procResult As Framework.ProcResult = New Framework.ProcResult With {
            .ProcName = "usp_DeleteClientPriceGroup",
            .RootName = "ClientPriceGroup",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.DELETE
        }

            'Execute stored procedure:
            Global.QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientPriceGroup), .CommandText = procResult.ProcName}
                cmd.Parameters.AddRange(Parameters.ToArray)
                cmd.ExecuteNonQuery()
                procResult.Finalise(webUserName, startTicks,,,)
            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks,,, sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks,, ex)
            Finally
                ' As in Save, related caches are expired after every attempt, whether or not it
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            Global.QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
