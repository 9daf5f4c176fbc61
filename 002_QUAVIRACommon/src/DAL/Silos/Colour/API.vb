' Gives cached read access to colour data, plus save and delete, through stored procedures on a
' database whose credentials are supplied at construction. Get first drops expired entries from a
' thread-safe cache and reuses the entry with the latest expiry if one is left. Otherwise it runs
' the read procedure, caps the rows and stores the result. Save and Delete run their procedures
' directly and then call the cache-expiry routines, whether or not the procedure succeeded. Each
' public method sets LastActivityDateTime and hides the busy indicator in an outer Finally;
' database errors are handed to the result's Finalise instead of being rethrown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Colour
Public Class API
#Region "Global Members"
    ''' <summary>
    ''' Used for every connection opened by Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds the cached read results; Get rebuilds it on every call by taking each item out and
    ''' adding back only the unexpired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Colour"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region

#Region "Get Functions"
    Public Function [Get]() As CacheItem

        ' These settings only matter on a cache miss, because a cache hit replaces this item
        ' entirely.
        Dim objCacheItem As New CacheItem
        With objCacheItem
            .ProcName = "usp_GetColour"
            .RootName = "Colour"
            .RootDisplayName = "Colour"
        End With
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try

            'loop through cache items and remove older versions AND originals > ExpiryMins
            Dim objTakenItem As CacheItem = Nothing
            ' The end value Count is read once, so each item present at the start is taken exactly
            ' once; for example, with three items and one past its expiry, two are put back.
            For intPass As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(objTakenItem) AndAlso objTakenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(objTakenItem)
            Next

            'find if there is a cache item for this query
            For Each objItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Get takes no query parameters, so any entry matches; descending order picks the
                ' one that expires last.
                objCacheItem = objItem
                Exit For
            Next

            ' Only an item that never came from the cache still has no MasterData, so only a miss
            ' reaches the database.
            If objCacheItem.MasterData Is Nothing Then
                ' CacheExists looks items up by this ID.
                objCacheItem.CacheItemID = DateTime.Now.Ticks 'Because each unique query is cached this will have a unique id
                objCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetColour)
                objCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetColour)
                objCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetColour)


                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim Adapter As New SqlDataAdapter
                Dim dt As New DataTable
                ' Handed to Finalise on every outcome below.
                Dim StartTicks As Long = DateTime.Now.Ticks 'YES THIS IS in sync ticks

                ' The same parameter list is attached to the command further down.
                objCacheItem.Parameters = objCacheItem.SQLParameters


                Try
                    'get connections
                    ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception and is caught below, so its message ends
                    ' up in Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = objCacheItem.QueryTimeout,
                        .CommandText = objCacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(objCacheItem.SQLParameters.ToArray)

                    Adapter.SelectCommand = cmd
                    ' Suspends notifications and constraint checks while the adapter fills the
                    ' table.
                    dt.BeginLoadData()
                    Adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim NumberOfRows As Integer = dt.Rows.Count
                    ' With MaxRows 500 and 620 rows, IsMaxRows is set and the first 500 rows are
                    ' kept. A MaxRows of 0 gives an empty clone with the same columns, because
                    ' CopyToDataTable throws on an empty sequence. A MaxRows of Nothing makes this
                    ' comparison Nothing, so no cap is applied.
                    If NumberOfRows > objCacheItem.MaxRows Then
                        objCacheItem.IsMaxRows = True
                        dt = If(objCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(objCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone()) 'ok this limits the rows to the max
                    End If
                    objCacheItem.MasterData = dt
                    ' The item joins the cache only after a fill that did not throw.
                    CacheItemList.Add(objCacheItem)
                    objCacheItem.Finalise(webUserName, StartTicks)

                Catch ex As SqlException
                    objCacheItem.Finalise(webUserName, StartTicks, , , ex)
                Catch ex As Exception
                    objCacheItem.Finalise(webUserName, StartTicks, , ex)
                Finally
                    ' Closes and disposes the connection even when the fetch failed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    Adapter.Dispose()
                End Try

                ' A failed item is returned at once and skips the max-rows handler.
                If objCacheItem.Success = False Then Return objCacheItem

            End If

            'HandleIsMaxRows
            If objCacheItem.IsMaxRows = True Then HandleDALIsMaxRows?.Invoke(objCacheItem)

            ' A cache hit keeps its IsMaxRows flag, so the handler fires again each time a capped
            ' entry is reused.
            Return objCacheItem
        Finally
            ' Runs on cache hits too, even though the busy indicator was only shown on a miss.
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Save Functions"
    ''' <summary>
    ''' ColourID is sent in and read back out, so the procedure's resulting ID becomes the result's
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(ByVal ColourID As Integer?, ByVal ColourName As String) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            'build params
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.InputOutput, ColourID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ColourName", SqlDbType.VarChar, ParameterDirection.Input, ColourName))

            Dim result As New ProcResult With {
                .ProcName = "usp_SaveColour",
                .RootName = "Colour",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            ' Shown before the connection opens; the outer Finally hides it on every exit path.
            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                'get connections
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveColour),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A missing ID counts as a failure and is sent to Finalise through the general
                ' Exception handler.
                If cmd.Parameters("@ColourID").Value Is System.DBNull.Value Then
                    Throw New Exception("No value was returned for ColourID")
                Else
                    result.ReturnValue = CType(cmd.Parameters("@ColourID").Value, Integer?)
                End If
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' Runs in Finally, so related caches are cleared even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Delete Functions"
    ''' <summary>
    ''' Unlike Save, ColourID is input only and nothing is read back, so ReturnValue stays unset.
    ''' </summary>
    Public Function Delete(ByVal ColourID As Integer?) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now

        Try
            'build params
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))

            'build result
            Dim result As New ProcResult With {
                .ProcName = "usp_DeleteColour",
                .RootName = "Colour",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.DELETE
            }

            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteColour),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                ' Success depends only on no exception being thrown; the number of rows affected
                ' is not checked.
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' Runs in Finally, so related caches are cleared whether or not the delete
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            ' Runs however the method exits, which keeps the busy indicator from staying visible.
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
