' Gives stored-procedure access to stock target rows: Get reads them through an in-memory cache,
' while Save and Delete write and then expire related cache. Every call opens its own connection
' from the credentials given at construction and closes it in a Finally block. Get prunes expired
' entries and reuses the freshest matching entry. Only on a miss does it run usp_GetStockTarget,
' trim the rows to MaxRows and add the result to CacheItemList. Errors are caught and recorded
' through Finalise on the returned result object instead of being thrown, so callers must check
' that result. Each method invokes the RENNONOR hourglass callbacks around its work.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.StockTarget

Public Class API

    ''' <summary>
    ''' Connection details supplied once at construction and used for every OpenConn call in Get,
    ''' Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cache of Get results shared by all calls on this instance; BlockingCollection allows TryTake
    ''' and Add to run concurrently while Get prunes it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockTarget"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached or freshly loaded result for the given StockTargetID, which may be Nothing;
    ''' failures come back as an unsuccessful CacheItem rather than as an exception.
    ''' </summary>
    Public Function [Get](Optional ByVal StockTargetID? As Integer = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(StockTargetID)
        With cacheItem
            .ProcName = "usp_GetStockTarget"
            .RootName = "StockTarget"
            .RootDisplayName = "StockTarget"
        End With

        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'clean up the cache, remove expired items
            For i As Integer = 1 To CacheItemList.Count
                ' With the default queue backing, taking Count items and re-adding the unexpired
                ' ones passes over each entry once and keeps their order; for example, with three
                ' entries where one expired a minute ago, two are put back and the loop ends.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'first check if the cached item exists
            For Each result As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are scanned latest expiry first, so the freshest match wins; both
                ' branches pick the first entry whose StockTargetID matches exactly, whether or
                ' not it was truncated.
                If result.IsMaxRows AndAlso (GeneralHelpers.ExactMatch(result.StockTargetID, StockTargetID)) Then
                    cacheItem = result
                    Exit For
                ElseIf GeneralHelpers.ExactMatch(result.StockTargetID, StockTargetID) Then 'NOTE watch out if more than 1 key
                    cacheItem = result
                    Exit For
                End If
            Next

            'else get from db
            If cacheItem.MasterData Is Nothing Then
                ' Reached only when the chosen item has no MasterData, meaning no usable cached
                ' match; the tick count of the current time becomes the ID that CacheExists looks
                ' up.
                cacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap are looked up per procedure from the data
                ' layer settings.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTarget)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTarget)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTarget)

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim adapter As New SqlDataAdapter
            Dim dt As New DataTable
            Dim startTicks As Long = DateTime.Now.Ticks

        cacheItem.Parameters = cacheItem.SQLParameters

            Try
                RENNONOR.ShowDALHourGlass?.Invoke()
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

            cmd = New SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItem.QueryTimeout
            cmd.CommandText = cacheItem.ProcName
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            ' Rows beyond the cap are dropped and the item is flagged; for example, MaxRows 500
            ' with 612 returned rows keeps the first 500 and sets IsMaxRows.
            If dt.Rows.Count > cacheItem.MaxRows Then
                cacheItem.IsMaxRows = True
                dt = (From myDataRow In dt Take cacheItem.MaxRows).CopyToDataTable
            End If
            cacheItem.MasterData = dt
            ' Added only after a successful fill, so a query that fails never enters the cache.
            Me.CacheItemList.Add(cacheItem)

            cacheItem.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlClient.SqlException
            ' Errors are recorded on the item instead of rethrown; SqlException and other
            ' exceptions go to different Finalise arguments.
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
        Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex)
        Finally
            conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
        End Try

            ' An unsuccessful load is returned at once and skips the max-rows handler.
            If Not cacheItem.Success Then Return cacheItem

        End If

        ' Fires for truncated results whether they came from the cache or from the database.
        If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        Return cacheItem

        Finally
            ' The hourglass hide callback runs on every exit, including the early return and cache
            ' hits.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Writes one stock target with usp_SaveStockTarget and returns a ProcResult whose ReturnValue
    ''' holds the StockTargetID read back from the InputOutput parameter.
    ''' </summary>
    Public Function Save(ByVal DefaultStockLocationID? As Integer, ByVal LocationID? As Integer, ByVal MaxQty? As Decimal, ByVal MinQty? As Decimal, ByVal ProductID? As Integer, ByVal StockTargetID? As Integer, IsMoveStock As Boolean, ByVal RowVersionID? As Long) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("DefaultStockLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultStockLocationID))
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("MaxQty", SqlDbType.Decimal, ParameterDirection.Input, MaxQty))
            parameters.Add(ParameterHelper.CreateParameter("MinQty", SqlDbType.Decimal, ParameterDirection.Input, MinQty))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            ' InputOutput so the procedure can send back the row's ID after the call.
            parameters.Add(ParameterHelper.CreateParameter("StockTargetID", SqlDbType.Int, ParameterDirection.InputOutput, StockTargetID))
            parameters.Add(ParameterHelper.CreateParameter("IsMoveStock", SqlDbType.Bit, ParameterDirection.Input, IsMoveStock))
            parameters.Add(ParameterHelper.CreateParameter("RowVersionID", SqlDbType.BigInt, ParameterDirection.Input, RowVersionID))

            Dim procResult As New ProcResult With {
                     .ProcName = "usp_SaveStockTarget",
                     .RootName = "StockTarget",
                     .Parameters = parameters,
                     .ProcType = Enums.ProcType.SAVE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockTarget)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A missing ID counts as a failure: the thrown exception is caught below and
                ' recorded on procResult.
                If cmd.Parameters("@StockTargetID").Value Is DBNull.Value Then Throw New Exception("No value was returned for StockTargetID")
                procResult.ReturnValue = cmd.Parameters("@StockTargetID").Value

                procResult.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' Related cache is expired in Finally, so this happens after failed saves as well
                ' as successful ones, and before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Removes one stock target with usp_DeleteStockTarget; unlike Save it reads no output
    ''' parameter and sets no ReturnValue.
    ''' </summary>
    Public Function Delete(ByVal StockTargetID? As Integer) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("StockTargetID", SqlDbType.Int, ParameterDirection.Input, StockTargetID))

            Dim procResult As New ProcResult With {
                     .ProcName = "usp_DeleteStockTarget",
                     .RootName = "StockTarget",
                     .Parameters = parameters,
                     .ProcType = Enums.ProcType.DELETE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteStockTarget)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                procResult.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' As in Save, delete-related cache is expired whether or not the procedure
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
