' Reads and writes VAT types through stored procedures, keeping fetched read results in an
' in-memory cache list. Get first drops expired cache entries, reuses the newest one left, and
' otherwise runs usp_GetVATType, cuts over-limit results and adds the new item to the list. Save
' and Delete each run one stored procedure on a new connection, report through a ProcResult, and
' call the CacheExpiry hooks whether or not the call succeeded. Each public method stamps the last
' activity time and runs its work between the optional show and hide hourglass callbacks, with the
' hide in an outer Finally.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.VATType
Public Class API

    ''' <summary>
    ''' Set once in the constructor and used to open the connection in Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Several items can be held at once; Get removes expired ones and picks the one with the
    ''' latest expiry.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "VATType"
    ''' <summary>
    ''' Is a cache item for the given ID in existance?
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' CacheItemID is set by Get to the tick count at the moment of the fetch, so the id to
            ' pass is that tick value.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id)).Any()
        End Get
    End Property
    Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get]() As CacheItem

        ' This default item has no MasterData and stays the result only when no live cached item
        ' is found, which is what sends Get to the database below.
        Dim lookforcacheitem As CacheItem = New CacheItem()

        lookforcacheitem.ProcName = "usp_GetVATType"
        lookforcacheitem.RootName = "VATType"
        lookforcacheitem.RootDisplayName = "VATType"

        Dim webUserName As String = Nothing

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' The loop runs as many times as the list held at the start; each pass takes one item
            ' and adds it back only if it has not expired. Three items with one expired leave two.
            ' If TryTake fails, AndAlso skips the expiry check on the empty value.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next 'Clean Up
            ' Ordering by expiry puts the newest harvest first; an empty list leaves the default
            ' item in place.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                lookforcacheitem = item
                Exit For 'Get the latest item
            Next
            If lookforcacheitem.MasterData Is Nothing Then
                'Harvest fresh stuff
                lookforcacheitem.CacheItemID = DateTime.Now.Ticks

                ' Timeout, expiry and row limit are looked up per procedure through the enum
                ' value.
                lookforcacheitem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVATType)
                lookforcacheitem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVATType)
                'Set the Query Row Limit for safety
                lookforcacheitem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVATType)

                Dim conn As New Framework.Connection

                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter

                Dim dtFetched As New DataTable()

                Dim startTicks As Long = DateTime.Now.Ticks

                lookforcacheitem.Parameters = lookforcacheitem.SQLParameters

                Try
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A false return turns ConnectionError into an exception, which the general
                    ' Catch hands to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = lookforcacheitem.QueryTimeout, .CommandText = lookforcacheitem.ProcName}
                    cmd.Parameters.AddRange(lookforcacheitem.SQLParameters.ToArray)


                    adapter.SelectCommand = cmd
                    ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                    ' constraints while Fill loads the rows.
                    dtFetched.BeginLoadData()
                    adapter.Fill(dtFetched)
                    dtFetched.EndLoadData()
                    Dim rowCount As Integer = dtFetched.Rows.Count

                    ' With MaxRows 500 and 620 rows fetched, IsMaxRows is set and the first 500
                    ' rows are kept; exactly 500 rows are not flagged.
                    If rowCount > lookforcacheitem.MaxRows Then
                        lookforcacheitem.IsMaxRows = True
                        ' A MaxRows of 0 keeps an empty table with the same columns.
                        dtFetched = If(lookforcacheitem.MaxRows > 0, dtFetched.AsEnumerable().Take(lookforcacheitem.MaxRows).CopyToDataTable(), dtFetched.Clone())
                    End If

                    ' The item goes into the cache only after a successful Fill; a failure before
                    ' this point leaves the list as it was.
                    lookforcacheitem.MasterData = dtFetched

                    'Sync blocking we don't want two threads writing at the same time
                    CacheItemList.Add(lookforcacheitem)

                    lookforcacheitem.Finalise(webUserName, startTicks)

                Catch e As Data.SqlClient.SqlException
                    ' A SqlException goes in the fifth argument slot of Finalise, any other
                    ' exception in the fourth.
                    lookforcacheitem.Finalise(webUserName, startTicks, , , e)

                Catch ex As Exception
                    lookforcacheitem.Finalise(webUserName, startTicks, , ex)

                Finally
                    ' The connection and adapter are released whether the fetch worked or not.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed fetch is returned at once, so the max-rows handler below does not run
                ' for it.
                If Not lookforcacheitem.Success Then
                    Return lookforcacheitem
                End If
            End If

            ' A reused cached item keeps its IsMaxRows flag, so the handler fires on every Get
            ' that returns a cut result, not only the first.
            If lookforcacheitem.IsMaxRows Then
                QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(lookforcacheitem)
            End If
            Return lookforcacheitem
        Finally

            ' Runs on every exit path, including the early return of a failed fetch.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function


    ''' <summary>
    ''' Saves VATTypes
    ''' </summary>
    ''' <param name="SortOrder"></param>
    ''' <param name="VATTypeID"></param>
    ''' <param name="VATTypeName"></param>

    Public Function Save(
                ByVal [SortOrder] As Nullable(Of Integer),
                ByVal [VATTypeID] As Nullable(Of Integer), ByVal [VATTypeName] As String
                        ) As Framework.ProcResult


        Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)

        Dim webUserName As String = Nothing
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            parameters.Add(ParameterHelper.CreateParameter("SortOrder", Data.SqlDbType.Int, Data.ParameterDirection.Input, SortOrder))
            ' VATTypeID is InputOutput so the procedure can write back the key; it is read back
            ' after the call under the name @VATTypeID.
            parameters.Add(ParameterHelper.CreateParameter("VATTypeID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, VATTypeID))
            parameters.Add(ParameterHelper.CreateParameter("VATTypeName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, VATTypeName))
            Dim procresult As Framework.ProcResult = New Framework.ProcResult() With {.ProcName = "usp_SaveVATType", .RootName = "VATType", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As Framework.Connection = New Framework.Connection()
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVATType), .CommandText = procresult.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                'Get the PRIMARY KEY if not set (Insert)
                If cmd.Parameters("@VATTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for VATTypeID")
                ' A DBNull key throws just above, which the general Catch records as a failure
                ' rather than returning an empty key.
                procresult.ReturnValue = CType(cmd.Parameters("@VATTypeID").Value, Nullable(Of Integer))

                procresult.Finalise(webUserName, startTicks)

            Catch e As Data.SqlClient.SqlException
                procresult.Finalise(webUserName, startTicks, , , e)
            Catch ex As Exception
                procresult.Finalise(webUserName, startTicks, , ex)
            Finally


                ' Expiry runs in Finally, so related caches are cleared after a failed save as
                ' well as a good one.
                CacheExpiry.ExpireSaveRelatedCache()

                conn?.CloseConn()

                conn.Dispose()
            End Try
            ' The return sits inside the outer Try, so the hourglass is hidden after the result is
            ' ready.
            Return procresult

        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Deletes VATTypes
    ''' </summary>
    ''' <param name="VATTypeID"></param>
    Public Function Delete(
                   ByVal [VATTypeID] As Nullable(Of Integer)
                                            ) As Framework.ProcResult

        Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)()
        Dim webUserName As String = Nothing
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Input only; unlike Save, nothing is read back from the command after it runs.
            parameters.Add(ParameterHelper.CreateParameter("VATTypeID", Data.SqlDbType.Int, Data.ParameterDirection.Input, VATTypeID))

            Dim procresult As Framework.ProcResult = New Framework.ProcResult() With {.ProcName = "usp_DeleteVATType", .RootName = "VATType", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As Framework.Connection = New Framework.Connection()
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVATType), .CommandText = procresult.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                procresult.Finalise(webUserName, startTicks)

            Catch e As Data.SqlClient.SqlException
                procresult.Finalise(webUserName, startTicks, , , e)
            Catch ex As Exception
                procresult.Finalise(webUserName, startTicks, , ex)
            Finally


                ' As in Save, related caches are expired whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()

                conn?.CloseConn()

                conn.Dispose()
            End Try
            Return procresult
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

End Namespace
