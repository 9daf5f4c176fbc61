' Reads, saves and deletes Variety records through stored procedures, and keeps read results in an
' in-memory cache held by each API instance. Get first drops expired cache entries. It then looks
' for a cached item that matches the search text and only runs usp_GetVariety when none matches,
' adding the new result to the cache. Save and Delete run their procedures directly and, whether
' they pass or fail, call CacheExpiry to empty the Variety cache and two related ones. Every
' method stamps LastActivityDateTime on RENNONOR, wraps its work in the optional hourglass
' callbacks, and reports connection and database errors through Finalise on the object it returns.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace DAL.Silos.Variety
Public Class API

    ''' <summary>
    ''' Server, database, user name and password from these credentials open a new
    ''' Framework.Connection in each Get, Save and Delete call.
    ''' </summary>
    Private _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' BlockingCollection allows concurrent Add and TryTake, and its default backing store is a
    ''' first-in, first-out queue. The expiry sweep in Get relies on that order so that it visits
    ''' each item once.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Variety"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Returns a CacheItem for the search text: a matching unexpired cached item if there is one,
    ''' otherwise a fresh result from usp_GetVariety. On failure the returned item has Success False
    ''' and is not cached.
    ''' </summary>
    Public Overloads Function [Get](Optional ByVal DBSearchText As String = Nothing) As CacheItem

        ' The item starts empty and carries only the search text. A cache hit replaces it below,
        ' and a MasterData that is still Nothing is what marks a miss.
        Dim newCacheItem As New CacheItem(DBSearchText) With {.ProcName = "usp_GetVariety", .RootName = "Variety", .RootDisplayName = "Variety"}
        Dim webUserName As String = Nothing

        ' Stamped on every call, whether or not the cache is hit.
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()

        Try
            ' The loop bound is read once, so each of the Count items is taken once and only items
            ' whose ExpiryDateTime is still ahead are put back. Example: three items with one
            ' expired leaves two.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
            Next

            ' Sorting by newest expiry first means that, when several items match, the most
            ' recently cached one wins. Capped items are compared through
            ' GeneralHelpers.ExactMatch instead of plain equality.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                Else
                    ' VB string equality treats Nothing and an empty string as equal, so a Nothing
                    ' search reuses a cached empty-text result and the other way round.
                    If cachedItem.DBSearchText = DBSearchText Then
                        newCacheItem = cachedItem
                        Exit For
                    End If

                End If
            Next

            ' Items enter the cache only after MasterData is set, so a hit always has data and
            ' skips the query.
            If newCacheItem.MasterData Is Nothing Then

                ' Ticks serve as a unique ID. Two items created in the same tick would share an ID,
                ' and CacheExists still reports True for it.
                newCacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap come from per-procedure settings and are
                ' read only on a miss.
                newCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVariety)
                newCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVariety)
                newCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVariety)

                Dim conn As New Framework.Connection
                Dim SqlCommand As SqlClient.SqlCommand
                Dim SqlDataAdapter As New SqlClient.SqlDataAdapter
                Dim SqlDataTable As New DataTable
                ' The start time is handed to Finalise on every outcome below.
                Dim startTicks As Long = Date.Now.Ticks

                ' Each read of SQLParameters builds a new list, so the list kept in Parameters is
                ' separate from the one added to the command below.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try
                    ' The hourglass is shown only on a miss. The outer Finally hides it on every
                    ' exit, including cache hits.
                    If QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

                    ' A failed open is turned into an exception carrying ConnectionError, so it
                    ' reaches the generic catch and Finalise instead of leaving the method.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    SqlCommand = New SqlClient.SqlCommand
                    With SqlCommand
                        .Connection = conn.Conn
                        .CommandType = System.Data.CommandType.StoredProcedure
                        .CommandTimeout = newCacheItem.QueryTimeout
                        .CommandText = newCacheItem.ProcName

                        .Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                    End With

                    SqlDataAdapter.SelectCommand = SqlCommand


                    ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
                    ' constraint checks while Fill loads the rows.
                    SqlDataTable.BeginLoadData()
                    SqlDataAdapter.Fill(SqlDataTable)
                    SqlDataTable.EndLoadData()

                    ' Example: MaxRows 500 and 730 rows returned keeps the first 500 and sets
                    ' IsMaxRows. A MaxRows of 0 with any rows keeps an empty table with the same
                    ' columns.
                    If SqlDataTable.Rows.Count > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        SqlDataTable = If(newCacheItem.MaxRows > 0, SqlDataTable.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable, SqlDataTable.Clone())
                    End If

                    newCacheItem.MasterData = SqlDataTable

                    ' The item is cached only after the fill succeeds. An exception in open or
                    ' Fill skips this line, so failed reads are never cached.
                    CacheItemList.Add(newCacheItem)

                    newCacheItem.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ' SQL errors and all other errors go to Finalise separately, and the item is
                    ' returned rather than the error rethrown.
                    newCacheItem.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                Catch ex As Exception
                    newCacheItem.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Cleanup runs whether the query succeeded or not.
                    conn.CloseConn()
                    conn.Dispose()
                    SqlDataAdapter.Dispose()
                End Try

                ' A failed fetch returns at once and skips the max-rows handler.
                If newCacheItem.Success = False Then
                    Return newCacheItem
                End If

            End If

            ' This also runs for cache hits, so a capped result triggers HandleDALIsMaxRows each
            ' time it is served.
            If newCacheItem.IsMaxRows Then

                If QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows.Invoke(newCacheItem)

            End If

            Return newCacheItem
        Finally
            If QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates a Variety through usp_SaveVariety. It returns a ProcResult whose
    ''' ReturnValue is the VarietyID the procedure writes back.
    ''' </summary>
    Public Overloads Function Save(ByVal ParentVarietyID As System.Nullable(Of Integer), _
        ByVal VarietyID As System.Nullable(Of Integer), _
        ByVal VarietyName As String _
        ) As DAL.Framework.ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        Dim result As Framework.ProcResult
        Dim startTicks As Long

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()

        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ParentVarietyID", Data.SqlDbType.Int, Data.ParameterDirection.Input, ParentVarietyID))
            ' This parameter is InputOutput: the given ID goes in, and the procedure returns the
            ' saved ID in the same parameter.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VarietyID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, VarietyID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VarietyName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, VarietyName))


            result = New Framework.ProcResult With {.ProcName = "usp_SaveVariety",
                   .RootName = "Variety",
                   .Parameters = parameters,
                   .ProcType = DAL.Constants.Enums.ProcType.SAVE}

            If QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

            Dim conn As New Framework.Connection

            Dim SqlCommand As SqlClient.SqlCommand

            startTicks = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                SqlCommand = New SqlClient.SqlCommand
                With SqlCommand
                    .Connection = conn.Conn
                    .CommandType = System.Data.CommandType.StoredProcedure
                    .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVariety)
                    .CommandText = result.ProcName

                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()

                    ' A null returned ID is turned into an exception, so Finalise receives it as
                    ' an error. Example: saving with VarietyID Nothing and getting 42 back sets
                    ' ReturnValue to 42.
                    If .Parameters("@VarietyID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for VarietyID")
                    End If

                    result.ReturnValue = .Parameters("@VarietyID").Value
                End With

                result.Finalise(webUserName, startTicks)


            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, exception:=ex)
            Finally
                ' The caches are cleared even when the save failed, so none of the three cached
                ' lists survive a write attempt.
                CacheExpiry.ExpireSaveRelatedCache()

                conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            If QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Deletes one Variety through usp_DeleteVariety. Unlike Save, it reads nothing back, so no
    ''' ReturnValue is set here.
    ''' </summary>
    Public Overloads Function Delete(ByVal VarietyID As System.Nullable(Of Integer) _
        ) As DAL.Framework.ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        Dim result As Framework.ProcResult
        Dim startTicks As Long

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()

        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VarietyID", Data.SqlDbType.Int, Data.ParameterDirection.Input, VarietyID))

            result = New Framework.ProcResult With {.ProcName = "usp_DeleteVariety",
                   .RootName = "Variety",
                   .Parameters = parameters,
                   .ProcType = DAL.Constants.Enums.ProcType.DELETE}

            If QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass.Invoke()

            Dim conn As New Framework.Connection

            Dim SqlCommand As SqlClient.SqlCommand

            startTicks = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                SqlCommand = New SqlClient.SqlCommand
                With SqlCommand
                    .Connection = conn.Conn
                    .CommandType = System.Data.CommandType.StoredProcedure
                    .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVariety)
                    .CommandText = result.ProcName

                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()

                End With

                result.Finalise(webUserName, startTicks)


            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, exception:=ex)
            Finally
                ' The same cache clearing as Save, run on success and failure alike.
                CacheExpiry.ExpireDeleteRelatedCache()

                conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            If QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass.Invoke()
        End Try

    End Function

End Class
End Namespace
