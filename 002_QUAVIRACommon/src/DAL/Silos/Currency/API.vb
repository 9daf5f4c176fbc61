' Reads, saves and deletes currency records through stored procedures, with an in-memory cache in
' front of the reads. Get first drops expired cache items, then searches the remaining items,
' latest expiry first, for one that can answer the request. On a miss it runs usp_GetCurrency,
' trims the result to MaxRows, caches it, and returns the result through ApplyLinq for final
' filtering. Save and Delete run their procedures directly and, whether they succeed or fail, call
' CacheExpiry to drop related cached data. Each call records RENNONOR.LastActivityDateTime and
' invokes the hourglass callbacks around the database work.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework.CacheItem
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Currency

Public Class API

    ''' <summary>
    ''' Shared by every Get call on this instance. Get adds items on a cache miss and removes them
    ''' once their ExpiryDateTime has passed. BlockingCollection allows concurrent TryTake and Add.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Currency"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item As CacheItem)
                                              Return item.CacheItemID = id
                                          End Function).Any()
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Supplies server, database and login to every OpenConn call in this class.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


#End Region 'Constructors


#Region "Methods"


    Public Function [Get](Optional CurrencyID? As Integer = Nothing) As CacheItem
        ' A new item has no MasterData. That Nothing marks a cache miss unless the search below
        ' replaces o with a cached item.
        Dim o As New CacheItem(CurrencyID)
        o.ProcName = "usp_GetCurrency"
        o.RootName = "Currency"
        o.RootDisplayName = "Currency"
        Dim webUserName As String = Nothing

        'Keep a track of the most recent time there was any activity
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Expire all the out of date cache items
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(takenItem)
            Next

            'If the current procedure returns a cache item by default it is assumed that caching is allowed and the following code looks in the cache
            'for an unexpired entry. If no such entry is found the MasterData table remains nothing so that the code after the cache checking knows
            'that it must go off and access the database to get the required information. Otherwise everything is in place for the method to return 
            'results from the cache. Ultimately if caching is implemented on the current procedure if will be possible to test to see if
            'o.MasterData is nothing (ie the caching was not successful) and if so decide what further actions to take (if any)
            For Each cacheSearch In Me.CacheItemList.OrderByDescending(Function(item As CacheItem)
                                                                           Return item.ExpiryDateTime
                                                                       End Function)
                ' A truncated (IsMaxRows) item is reused only for exactly the same CurrencyID. An
                ' untruncated item cached with no CurrencyID holds the full list, so it can serve
                ' any ID. For example, a cached full list answers Get(5), and ApplyLinq then
                ' narrows it.
                If cacheSearch.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cacheSearch.CurrencyID, CurrencyID) Then
                        o = cacheSearch
                        Exit For
                    End If
                Else
                    If cacheSearch.CurrencyID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheSearch.CurrencyID, CurrencyID) Then
                        o = cacheSearch
                        Exit For
                    Else
                        Continue For
                    End If
                End If
            Next
            If o.MasterData Is Nothing Then
                ' Ticks give the new cache item a time-based ID. Timeout, expiry and row limit are
                ' all looked up per procedure.
                o.CacheItemID = Date.Now.Ticks
                o.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCurrency)
                o.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCurrency)
                o.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCurrency)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks = Date.Now.Ticks
                o.Parameters = o.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Build the query that will obtain the required data
                    cmd = New SqlCommand()
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = o.QueryTimeout
                        .CommandText = o.ProcName
                        .Parameters.AddRange(o.SQLParameters.ToArray)
                    End With
                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount = dt.Rows.Count
                    ' When MaxRows is Nothing, the lifted comparison yields Nothing, which If
                    ' treats as False, so no trimming happens. With MaxRows 100 and 250 rows, the
                    ' first 100 are kept. With MaxRows 0, an empty clone is used, because
                    ' Take(0).CopyToDataTable would throw.
                    If rowCount > o.MaxRows Then
                        o.IsMaxRows = True
                        dt = If(o.MaxRows.Value > 0, dt.AsEnumerable.Take(o.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If
                    o.MasterData = dt

                    ' Only reached after Fill succeeds, so a failed read is never cached.
                    Me.CacheItemList.Add(o)

                    o.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    ' SqlException goes in a different Finalise argument position from other
                    ' exceptions, which keeps SQL errors apart from general ones.
                    o.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    o.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' either way.
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed read returns the unfiltered item so the caller can inspect Success.
                If Not o.Success Then Return o
            End If
            ' Fires for truncated items whether they came from the cache or were just loaded.
            If o.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(o)

            'At this point we have a non-expired cached version of the original stored procedure. We pass this on to the Linq code to filter down to
            'the desired value(s) before we return to the caller
            Return o.ApplyLinq(CurrencyID)
        Finally
            ' Runs on every exit, including cache hits, where ShowDALHourGlass was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


    ''' <summary>
    ''' CurrencyID is sent as InputOutput. After the procedure runs, its returned value becomes
    ''' result.ReturnValue. A DBNull there raises an exception, which the Catch records through
    ''' Finalise instead of rethrowing.
    ''' </summary>
    Public Function Save(CurrencyCode As String, CurrencyID? As Integer, CurrencyName As String, ExchangeRate? As Decimal, SageCurrency? As Integer) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Build the Parameters for usp_SaveCurrency
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrencyCode", SqlDbType.VarChar, ParameterDirection.Input, CurrencyCode))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.InputOutput, CurrencyID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrencyName", SqlDbType.VarChar, ParameterDirection.Input, CurrencyName))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRate", SqlDbType.Decimal, ParameterDirection.Input, ExchangeRate))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SageCurrency", SqlDbType.Int, ParameterDirection.Input, SageCurrency))
            Dim result As New ProcResult With {.ProcName = "usp_SaveCurrency", .RootName = "Currency", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
            ' Shown before connecting and hidden by the outer Finally, so the hourglass is cleared
            ' even when opening the connection fails.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand()
                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    ' Save has no cache item, so the timeout is read directly for
                    ' usp_SaveCurrency.
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveCurrency)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()
                    If .Parameters("@CurrencyID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for CurrencyID")
                    Else
                        result.ReturnValue = DirectCast(.Parameters("@CurrencyID").Value, Integer?)
                    End If

                    result.Finalise(webUserName, startTicks)
                End With
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Runs even after a failed save, so related cached reads are dropped whatever the
                ' outcome.
                CacheExpiry.ExpireSaveRelatedCache()
                If Not conn Is Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


    ''' <summary>
    ''' Mirrors Save with one input-only parameter and no returned value. Success or failure is
    ''' reported only through the ProcResult that Finalise fills in.
    ''' </summary>
    Public Function Delete(CurrencyID? As Integer) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Build the Parameters for usp_DeleteCurrency
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            Dim result As New ProcResult With {.ProcName = "usp_DeleteCurrency", .RootName = "Currency", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand()
                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteCurrency)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks)
                End With
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Like Save's Finally, this clears related cache entries whether or not the delete
                ' succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If Not conn Is Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region 'Methods


End Class

End Namespace
