' Serves payment-method rows through an in-memory cache, calling usp_GetPaymentMethod only when no
' live cached entry fits the three requested flags. Get drops expired entries, then looks for a
' reusable one. On a miss it fills a DataTable using the stored credentials, caps it at MaxRows,
' adds the entry to CacheItemList and lets Finalise record the outcome. A successful call ends in
' ApplyLinq, which returns a new item holding a filtered copy of the rows.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.PaymentMethod
''' <summary>
''' PaymentMethod table/stored-procedure access interface.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance; Get adds an entry only after setting its
    ''' MasterData, and the miss test below relies on that.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PaymentMethod"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <returns>TRUE, if the cached object exists.><param name="id">The request ID.</param></returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <returns>Returns the cached object if it exists,
    ''' otherwise queries data from the database, inserts into cache and returns the object.
    ''' </returns>
    Public Function [Get](Optional ByVal IsInsertable As Boolean = False, Optional ByVal IsNonVoucher As Boolean = False, Optional ByVal IsProcess As Boolean = False) As CacheItem
        ' Starts with the caller's flags and no MasterData, and a cache hit replaces it, so a
        ' MasterData still Nothing at the check below means a miss.
        Dim requestCacheItem As New CacheItem(IsInsertable, IsNonVoucher, IsProcess)
        requestCacheItem.ProcName = "usp_GetPaymentMethod"
        requestCacheItem.RootName = "PaymentMethod"
        requestCacheItem.RootDisplayName = "PaymentMethod"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' One cutoff is used for the whole sweep, so every entry is judged against the same
            ' moment.
            Dim expiryCutoff As Date = Date.Now
            ' Runs once for each entry present at the start: each TryTake removes one entry, and
            ' only unexpired ones go back. For example, three entries with one expired leave two.
            ' A failed TryTake adds nothing, and the loop goes on.
            For itemIndex As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > expiryCutoff Then CacheItemList.Add(item)
            Next

            ' Entries are tried latest expiry first, and the first one that fits is used.
            For Each cacheItemX As CacheItem In
                (From ci In CacheItemList
                 Order By ci.ExpiryDateTime Descending)
                ' A truncated entry lacks the rows past MaxRows, so it is reused only when
                ' ExactMatch accepts all three flag pairs, rather than being filtered for another
                ' request.
                If cacheItemX.IsMaxRows Then
                    If ExactMatch(cacheItemX.IsInsertable, IsInsertable) AndAlso
                       ExactMatch(cacheItemX.IsNonVoucher, IsNonVoucher) AndAlso
                       ExactMatch(cacheItemX.IsProcess, IsProcess) Then
                        requestCacheItem = cacheItemX
                        Exit For
                    End If
                Else
                    ' A full entry fetched with a flag False fits a request with that flag either
                    ' way, since ApplyLinq narrows later, while one fetched with it True fits only
                    ' a True request. For example, a cached (False, False, False) serves (True,
                    ' False, True), but a cached (True, False, False) does not serve (False,
                    ' False, False).
                    If cacheItemX.IsInsertable AndAlso cacheItemX.IsInsertable <> IsInsertable Then
                        Continue For
                    End If
                    If cacheItemX.IsNonVoucher AndAlso cacheItemX.IsNonVoucher <> IsNonVoucher Then
                        Continue For
                    End If
                    If cacheItemX.IsProcess AndAlso cacheItemX.IsProcess <> IsProcess Then
                        Continue For
                    End If
                    requestCacheItem = cacheItemX
                    Exit For
                End If
            Next

            If requestCacheItem.MasterData Is Nothing Then
                ' The tick count becomes the entry's ID, which is the value CacheExists looks up.
                requestCacheItem.CacheItemID = Date.Now.Ticks
                requestCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPaymentMethod)
                requestCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPaymentMethod)
                requestCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPaymentMethod)
                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim responseDataTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' SQLParameters builds new objects on each read, so this stored set and the one
                ' added to the command are separate; a SqlParameter can belong to only one
                ' collection.
                requestCacheItem.Parameters = requestCacheItem.SQLParameters
                Try
                    If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, which the
                    ' general Catch below handles.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                         .CommandType = CommandType.StoredProcedure,
                                                         .CommandTimeout = requestCacheItem.QueryTimeout,
                                                         .CommandText = requestCacheItem.ProcName}
                    cmd.Parameters.AddRange(requestCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    responseDataTable.BeginLoadData()
                    adapter.Fill(responseDataTable)
                    responseDataTable.EndLoadData()
                    Dim rowCount As Integer = responseDataTable.Rows.Count

                    ' Only the first MaxRows rows are kept, and the entry is flagged. For example,
                    ' with MaxRows 500 and 620 rows returned, 500 are kept and IsMaxRows is True.
                    ' With MaxRows 0 and any rows, an empty table with the same columns is kept.
                    If rowCount > requestCacheItem.MaxRows Then
                        requestCacheItem.IsMaxRows = True
                        responseDataTable = If(requestCacheItem.MaxRows > 0, responseDataTable.AsEnumerable.Take(requestCacheItem.MaxRows).CopyToDataTable, responseDataTable.Clone())
                    End If

                    requestCacheItem.MasterData = responseDataTable
                    ' The entry joins the cache before Finalise runs.
                    CacheItemList.Add(requestCacheItem)
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              Nothing,
                                              Nothing,
                                              False)

                Catch sqlEx As SqlClient.SqlException
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              Nothing,
                                              sqlEx,
                                              False)
                Catch ex As Exception
                    requestCacheItem.Finalise(webUserName,
                                              startTicks,
                                              Nothing,
                                              ex,
                                              Nothing,
                                              False)
                Finally
                    ' Runs whether the fill succeeded or failed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' An unsuccessful request, as Success reports it, returns unfiltered, skipping
                ' both the row-cap handler and ApplyLinq.
                If Not requestCacheItem.Success Then Return requestCacheItem
            End If

            ' When a handler is set, it runs for a truncated entry on every call, whether the
            ' entry was just fetched or taken from the cache.
            If requestCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(requestCacheItem)

            ' The request's flags filter a copy of the entry's rows, so the cached table stays
            ' whole for later calls.
            Return requestCacheItem.ApplyLinq(IsInsertable,
                                              IsNonVoucher,
                                              IsProcess)
        Finally
            ' Hide runs on every exit, including cache hits where Show was not invoked.
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
        End Try
    End Function

End Class
End Namespace
