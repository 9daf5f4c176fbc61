' Reads, saves and deletes producer records through stored procedures, and keeps read results in
' an in-memory list of cached items that each carry an expiry time. Get first drops expired
' entries, then reuses a cached item whose ProducerID matches, and queries the database only when
' nothing matches; the fresh result is cut to a row limit and added to the shared CacheItemList.
' Save and Delete each open a new connection, run their procedure, then call CacheExpiry whether
' or not the call succeeded. Every public method stamps RENNONOR.LastActivityDateTime and hides
' the hourglass in a Finally. Database and connection errors are caught and passed to Finalise on
' the returned object rather than thrown.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.Producer
Public Class API

    ''' <summary>
    ''' Set once at construction and used to open a new connection on every database call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. Get removes items from it and re-adds them, and
    ''' adds newly fetched items.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Producer"

    ''' <summary>
    ''' As the default property, it can be read as api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' ProducerID is passed into the new CacheItem and compared with ExactMatch against cached
    ''' items, so Nothing is matched like any other value.
    ''' </summary>
    Public Function [Get](Optional ProducerID As Integer? = Nothing) As CacheItem
        Dim item As New CacheItem(ProducerID)
        item.ProcName = "usp_GetProducer"
        item.RootName = "Producer"
        item.RootDisplayName = "Producer"
        ' Stays Nothing here and is only handed on to Finalise.
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Remove expired items from the cache 
            For i As Integer = 1 To CacheItemList.Count
                ' Each pass takes one item and puts it back only if its expiry is still in the
                ' future. Count is read once when the loop starts, so three items with the middle
                ' one expired give three passes and two re-adds. If TryTake finds nothing, nothing
                ' is re-added.
                Dim x As CacheItem = Nothing
                If CacheItemList.TryTake(x) AndAlso x.ExpiryDateTime > Date.Now Then CacheItemList.Add(x)
            Next

            'Try to get this item from the cache
            For Each obj In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                ' Matches are visited latest expiry first, so the match expiring last wins. Both
                ' branches run the same test, so a truncated item is reused just like a full one.
                If obj.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(obj.ProducerID, ProducerID) Then
                        item = obj
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(obj.ProducerID, ProducerID) Then
                        item = obj
                        Exit For
                    End If

                End If

            Next
            ' Cached items get MasterData before they are added, so Nothing here means no cached
            ' match was found.
            If item.MasterData Is Nothing Then
                ' The current clock ticks become the ID that CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit come from per-procedure settings held by
                ' the data layer.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProducer)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProducer)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProducer)

                'Get this item from the database
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt1 As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' OpenConn reports failure by its return value. Throwing here sends it to the
                    ' general Catch so it is finalised like any other error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                               .Connection = conn.Conn,
                               .CommandType = CommandType.StoredProcedure,
                               .CommandTimeout = item.QueryTimeout,
                               .CommandText = item.ProcName
                           }
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    ' BeginLoadData turns off notifications and constraint checks while Fill loads
                    ' the rows.
                    dt1.BeginLoadData()
                    adapter.Fill(dt1)
                    dt1.EndLoadData()

                    'Check whether the DataTable satifies MaxRows
                    If dt1.Rows.Count > item.MaxRows Then
                        ' With MaxRows 500 and 620 rows returned, the flag is set and only the
                        ' first 500 rows are copied into a new table. Exactly 500 rows are not
                        ' flagged. With MaxRows 0, Take yields no rows and CopyToDataTable throws,
                        ' which lands in the general Catch.
                        item.IsMaxRows = True
                        dt1 = (From dr1 In dt1 Take item.MaxRows).CopyToDataTable
                    End If

                    'Add the DataTable to the Item and to the CacheItemList
                    item.MasterData = dt1
                    ' The item joins the cache only after a successful fill, so failed reads are
                    ' never cached.
                    CacheItemList.Add(item)
                    item.Finalise(webUserName, startTicks)

                Catch sqlex As SqlException
                    ' SqlException goes into a different argument slot than other exceptions, so
                    ' Finalise can tell the two apart.
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    item.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' Closing and disposing in Finally frees the connection whether the fill
                    ' succeeded or threw.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed read returns at once, without the max-rows callback.
                If Not item.Success Then
                    Return item
                End If
            End If

            ' Fires for a truncated result whether it was just fetched or came from the cache.
            If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            Return item
        Finally
            ' Runs on every exit, including cache hits and exceptions from the cache scan.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Runs usp_SaveProducer with the four values. ProducerID is InputOutput, so the procedure can
    ''' send an ID back into the result's ReturnValue.
    ''' </summary>
    Public Function Save(IsActive As Boolean, ProducerID As Integer?, ProducerName As String, Notes As String) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.InputOutput, ProducerID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ProducerName", SqlDbType.VarChar, ParameterDirection.Input, ProducerName))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

            Dim result As New ProcResult With {.ProcName = "usp_SaveProducer", .RootName = "Producer", .Parameters = parameters, .ProcType = ProcType.SAVE}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProducer),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A DBNull output is treated as a failure and finalised as an error, so
                ' ReturnValue is set only when an ID came back.
                If cmd.Parameters("@ProducerID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ProducerID")
                Else
                    result.ReturnValue = CType(cmd.Parameters("@ProducerID").Value, Integer?)
                End If
                result.Finalise(webUserName, startTicks)
            Catch sqlex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' Runs in Finally, so related cached data is expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Sends only the ID and reads nothing back. Success or failure is reported through Finalise on
    ''' the returned ProcResult.
    ''' </summary>
    Public Function Delete(ProducerID As Integer?) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))

            Dim result As New ProcResult With {.ProcName = "usp_DeleteProducer", .RootName = "Producer", .Parameters = parameters, .ProcType = ProcType.DELETE}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProducer),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                result.Finalise(webUserName, startTicks)
            Catch sqlex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' As with Save, the related cache is expired whatever the outcome of the delete.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
