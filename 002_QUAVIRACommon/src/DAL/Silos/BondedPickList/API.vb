' Wraps the BondedPickList stored procedures. Get reads usp_GetBondedPickList through an in-memory
' cache, while Save and Delete run their procedures directly and then call the related CacheExpiry
' methods. Get first purges expired entries, then looks for a cached item whose BondedPickListID
' exactly matches the request. Only on a miss does it open a connection, fill a DataTable, trim it
' to MaxRows and add it to the cache. Errors in the database step are recorded on the returned
' object through Finalise rather than thrown. Every call updates LastActivityDateTime and ends
' with the hide-hourglass callback.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList
Public Class API

#Region " Properties For Caching "

    ''' <summary>
    ''' The cache belongs to this instance and is not shared between API objects. A
    ''' BlockingCollection is backed by a FIFO ConcurrentQueue by default, which lets the expiry
    ''' loop in Get visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedPickList"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region


#Region " Public Functions And Subs "

    ''' <summary>
    ''' Every method opens and closes its own connection with these credentials, so no connection
    ''' outlives a call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials


    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                          Optional BondedPickListID As Integer? = Nothing) As CacheItem

        'Set Defaults
        Dim procName As String = "usp_GetBondedPickList"
        ' The item starts empty and holds only the requested ID. It is replaced only when a
        ' matching cached item is found, so a MasterData of Nothing later means a cache miss.
        Dim masterCacheItem As New CacheItem(BondedPickListID)
        masterCacheItem.ProcName = procName
        masterCacheItem.RootName = "BondedPickList"
        masterCacheItem.RootDisplayName = "BondedPickList"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'Remove any cache items that has expired
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so with N items it takes N times from the front and
                ' re-adds only live items at the back. For example, 3 items with 1 expired leaves
                ' 2.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Get the first successful cache item ordered by ExpiryDateTime, ensuring succesful caches take preference
            Dim cacheItems = From item In CacheItemList
                             Order By item.ExpiryDateTime Descending
            ' Latest expiry comes first, so when several cached items share the requested ID the
            ' most recently cached one wins.
            For Each item In cacheItems
                ' Both branches pick the first item whose BondedPickListID exactly matches the
                ' request, whether or not that item was truncated.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.BondedPickListID, BondedPickListID) Then
                        masterCacheItem = item
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(item.BondedPickListID, BondedPickListID) Then Continue For
                    masterCacheItem = item
                    Exit For
                End If
            Next

            'Check if we have something in the cache
            If masterCacheItem.MasterData Is Nothing Then

                ' The tick count becomes the entry's ID, which is what CacheExists searches for.
                masterCacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are looked up per procedure, so each
                ' stored procedure can be tuned separately.
                masterCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedPickList)
                masterCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedPickList)
                masterCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedPickList)

                ' Nothing in the cache - reload data from the database
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim tblDB As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ' Keeps the parameters built from the requested ID on the item, so Finalise and
                ' later readers can see what was queried.
                masterCacheItem.Parameters = masterCacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Create DB connection object 
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' Create command and parameters
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = masterCacheItem.QueryTimeout, .CommandText = masterCacheItem.ProcName}
                    cmd.Parameters.AddRange(masterCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads rows. EndLoadData restores them.
                    tblDB.BeginLoadData()
                    adapter.Fill(tblDB)
                    tblDB.EndLoadData()

                    Dim rowCount As Integer = tblDB.Rows.Count

                    'Check if too many rows are being returned, and if so, don't return all rows, just the allowable amount
                    If rowCount > masterCacheItem.MaxRows Then
                        ' Example: MaxRows 500 with 750 rows fetched keeps the first 500. A
                        ' MaxRows of zero or less keeps an empty table with the same columns.
                        masterCacheItem.IsMaxRows = True
                        tblDB = If(masterCacheItem.MaxRows > 0, tblDB.AsEnumerable.Take(masterCacheItem.MaxRows).CopyToDataTable, tblDB.Clone())
                    End If

                    ' MasterData is set before the item is added, so any cached item counts as a
                    ' hit. A failed Fill never reaches the Add, so failures are not cached.
                    masterCacheItem.MasterData = tblDB

                    'cache the item
                    CacheItemList.Add(masterCacheItem)

                    'Finalise the cache item
                    masterCacheItem.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' SQL errors are passed to Finalise in a different argument position from
                    ' other exceptions. Either way the error stays on the returned item.
                    masterCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    masterCacheItem.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' Free resources
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch returns at once and skips the max-rows callback. The outer
                ' Finally still hides the hourglass.
                If Not masterCacheItem.Success Then Return masterCacheItem

            End If

            ' This also runs for cache hits, so a truncated cached result triggers the callback on
            ' every Get.
            If masterCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(masterCacheItem)

            Return masterCacheItem

        Finally
            ' This runs on every call, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

#End Region

#Region " Public Functions & Procedures "

        ''' <summary>
        ''' Runs usp_SaveBondedPickList and returns a ProcResult whose ReturnValue is the ID the
        ''' procedure writes back. The related-cache expiry sits in the inner Finally, so it runs
        ''' even when the save fails.
        ''' </summary>
        Public Function Save(BondedPickListID As Integer?, BondedPickListTypeID As Integer?, ClientID As Integer?, FromLocationID As Integer?, ToLocationID As Integer?,
               Notes As String, RelatedBondedPickListID As Integer?) As Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' InputOutput lets the procedure overwrite this value with the saved row's ID,
                ' which is read after execution.
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.InputOutput, BondedPickListID))
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListTypeID", SqlDbType.Int, ParameterDirection.Input, BondedPickListTypeID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID))
                parameters.Add(ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("RelatedBondedPickListID", SqlDbType.Int, ParameterDirection.Input, RelatedBondedPickListID))

                Dim procResult As New Framework.ProcResult With {.ProcName = "usp_SaveBondedPickList", .RootName = "BondedPickList", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveBondedPickList), .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A DBNull output becomes an exception, which the catch below records on
                    ' procResult. The caller gets a failed result instead of a null ID.
                    If cmd.Parameters.Item("@BondedPickListID").Value Is DBNull.Value Then Throw New Exception("No value was returned for BondedPickListID")
                    procResult.ReturnValue = CType(cmd.Parameters.Item("@BondedPickListID").Value, Integer?)
                    procResult.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' Free resources
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function


        ''' <summary>
        ''' Runs usp_DeleteBondedPickList for one ID. Like Save, it expires related cache in the
        ''' Finally whether or not the delete succeeded.
        ''' </summary>
        Public Function Delete(BondedPickListID As Integer?) As Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))

                Dim procResult As New Framework.ProcResult With {.ProcName = "usp_DeleteBondedPickList", .RootName = "BondedPickList", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteBondedPickList), .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' No output is read, so success only means the procedure raised no error.
                    procResult.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' Free resources
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function

#End Region

End Class
End Namespace
