' Serves the rows of usp_GetStocktakeItem_InvalidCorrectionList, optionally narrowed by ProductID
' and StocktakeID, and reuses earlier results kept in an in-memory list when one can answer the
' request. Get first drops expired entries and then looks for a reusable entry. On a miss it runs
' the stored procedure and caches the result. It then hands back a copy filtered by
' CacheItem.ApplyLinq. The cache list belongs to each API instance, so results are shared only
' between calls on the same instance.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Diagnostics.CodeAnalysis
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.StocktakeItem_InvalidCorrectionList
    Public Class API

        ''' <summary>
        ''' Database login, used only on a cache miss; a cache hit never opens a connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds full query results, each with its own criteria and expiry. The expiry sweep in Get
        ''' relies on BlockingCollection's default first-in first-out order to visit each entry
        ''' once.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StocktakeItem_InvalidCorrectionList"

        ''' <summary>
        ''' IDs are the tick counts given to entries in Get, and ApplyLinq copies them onto returned
        ''' items, so a caller can test whether the entry behind its result is still cached.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) (item.CacheItemID = id)).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            ' ====================================================
            ' Used to set login credentials for the intended
            ' database.
            '
            ' Contains generic property/functions, used by all
            ' instances.
            ' ====================================================
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
                Optional ProductID As Integer? = Nothing,
                Optional StocktakeID As Integer? = Nothing) As CacheItem
            ' ====================================================
            ' Get a CacheItem (collection of cached data) of the 
            ' required StocktakeItem_InvalidCorrectionList, either from:
            '   1) In-memory CacheItem (collection of cached data), or
            '   2) execute the SQL query
            ' ====================================================
            Dim result As CacheItem = New CacheItem(ProductID, StocktakeID)
            ' ApplyLinq copies these names into the filtered item, and ProcName is also the
            ' command text sent to the database.
            With result
                .ProcName = "usp_GetStocktakeItem_InvalidCorrectionList"
                .RootName = "StocktakeItem_InvalidCorrectionList"
                .RootDisplayName = "StocktakeItem_InvalidCorrectionList"
            End With
            Dim webUserName As String = Nothing

            ' Recorded on every call, including cache hits.
            RENNONOR.LastActivityDateTime = Date.Now

            ' There is no Catch at this level, so an exception from ApplyLinq reaches the caller
            ' while the Finally still hides the hourglass.
            Try

                ' ----------------------------------------------------------------
                ' remove expired CacheItems
                ' ----------------------------------------------------------------
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once. Each pass takes the front entry and re-adds it
                    ' at the back only if it has not expired, so on one thread every starting
                    ' entry is checked once and survivors keep their order. Example: entries A, B,
                    ' C with B expired leave A, C. If the list is empty, TryTake returns False and
                    ' nothing is re-added.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' ----------------------------------------------------------------
                ' find the required cache item (if it exists, latest added to list first)
                ' ----------------------------------------------------------------
                For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Entries are tried latest expiry first. A truncated entry lacks the rows past
                    ' MaxRows, so narrowing it could lose matching rows, and that is why only an
                    ' identical request may use it.
                    If cacheItem.IsMaxRows Then
                        ' exact match required to use MaxRows cached item
                        If ExactMatch(cacheItem.ProductID, ProductID) AndAlso
                                ExactMatch(cacheItem.StocktakeID, StocktakeID) Then
                            result = cacheItem
                            Exit For
                        End If
                    Else
                        ' look for the most narrow item cached
                        If cacheItem.ProductID IsNot Nothing AndAlso Not ExactMatch(cacheItem.ProductID, ProductID) Then Continue For
                        ' The stocktake is never narrowed afterwards, so it must pass ExactMatch
                        ' even when the cached entry has no ProductID.
                        If Not ExactMatch(cacheItem.StocktakeID, StocktakeID) Then Continue For
                        ' A cached entry without a ProductID holds all products of its stocktake,
                        ' because ApplyLinq filters by product later. Example: an entry for
                        ' stocktake 5 with no product answers a request for product 12 in
                        ' stocktake 5.
                        result = cacheItem
                        Exit For
                    End If
                Next

                ' Only a cache hit replaces result, and the only Add below follows the MasterData
                ' assignment, so Nothing here means no entry could be reused.
                If result.MasterData Is Nothing Then

                    ' ----------------------------------------------------------------
                    ' set up new cached data
                    ' ----------------------------------------------------------------
                    result.CacheItemID = Date.Now.Ticks
                    ' The new entry's ID is the current tick count. Timeout, lifetime and row cap
                    ' are looked up through RENNONOR.DataLayer by the procedure's enum value.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem_InvalidCorrectionList)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem_InvalidCorrectionList)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem_InvalidCorrectionList)

                    ' ----------------------------------------------------------------
                    ' execute direct SQL query to get the data rows
                    ' ----------------------------------------------------------------
                    Using conn As New DAL.Framework.Connection, adapter As New SqlDataAdapter
                        Dim dt As New DataTable
                        Dim startTicks As Long = Date.Now.Ticks
                        ' SQLParameters builds new SqlParameter objects on each read, so the set
                        ' stored here is separate from the one added to the command; a parameter
                        ' object can belong to only one command's collection.
                        result.Parameters = result.SQLParameters

                        Try
                            RENNONOR.ShowDALHourGlass?.Invoke()

                            If Not conn.OpenConn(_appDbCredentials.Server,
                                                 _appDbCredentials.Database,
                                                 _appDbCredentials.UserName,
                                                 _appDbCredentials.Password) Then
                                ' Raising the connection error as an ordinary exception lets the
                                ' general Catch record it through Finalise.
                                Throw New Exception(conn.ConnectionError)
                            Else
                                Dim cmd = New SqlCommand With {
                                        .Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = result.QueryTimeout,
                                        .CommandText = result.ProcName
                                        }
                                cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                                adapter.SelectCommand = cmd

                                dt.BeginLoadData()
                                adapter.Fill(dt)
                                dt.EndLoadData()

                                Dim resultRowsReturned As Integer = dt.Rows.Count
                                ' Example: MaxRows 500 with 612 rows returned flags the entry and
                                ' keeps the first 500 rows. MaxRows 0 with any row returned flags
                                ' it and keeps only the column layout. A positive MaxRows here
                                ' means the table has rows, so CopyToDataTable never gets an empty
                                ' sequence.
                                If resultRowsReturned > result.MaxRows Then
                                    result.IsMaxRows = True
                                    dt = If(result.MaxRows > 0, dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable, dt.Clone())
                                End If
                                result.MasterData = dt

                                ' Only a successful fill reaches this Add, so failed queries are
                                ' never cached.
                                CacheItemList.Add(result)

                                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                            End If

                        Catch sqlEx As SqlException
                            ' Errors are recorded on the item through Finalise rather than thrown.
                            result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                        Catch ex As Exception
                            result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                        Finally
                            conn.CloseConn()

                        End Try
                    End Using

                    ' ----------------------------------------------------------------
                    ' error
                    ' ----------------------------------------------------------------
                    If Not result.Success Then
                        ' A failed item goes back unfiltered, without ApplyLinq, so the caller can
                        ' read the failure from it.
                        Return result
                    End If

                End If

                If result.IsMaxRows Then
                    ' Raised for fresh and reused truncated entries alike, with the unfiltered
                    ' entry.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' Only ProductID is filtered, since StocktakeID already matched exactly. The
                ' returned item owns a new table, so the caller never holds the cached one.
                Return result.ApplyLinq(ProductID)

            Finally
                ' Runs on every exit, even on cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
