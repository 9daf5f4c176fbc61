' Serves the GRNI analysis list through a per-instance cache in front of the stored procedure
' usp_GetPurchaseOrder_GRNIAnalysisList. Get first drops expired items from CacheItemList, then
' looks, newest first, for a cached item whose parameters can answer the request. Only on a miss
' does it open a connection with the stored credentials, fill a DataTable, cap it at MaxRows and
' add the item to the list. A successful result is returned through ApplyLinq with the requested
' currency and supplier.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_GRNIAnalysisList
Public Class API
    ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Items are added only after their MasterData is set. The BlockingCollection lets concurrent
    ''' calls take and add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_GRNIAnalysisList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Errors from opening the connection or running the query are caught and recorded on the
    ''' returned item through Finalise, not thrown.
    ''' </summary>
    Public Function [Get](Optional CurrencyID As Integer? = Nothing, Optional SupplierID As Integer? = Nothing, Optional OrderFromDate As DateTime? = Nothing) As CacheItem
        Dim r As New CacheItem(CurrencyID, SupplierID, OrderFromDate)
        r.ProcName = "usp_GetPurchaseOrder_GRNIAnalysisList"
        r.RootName = "PurchaseOrder_GRNIAnalysisList"
        r.RootDisplayName = "PurchaseOrder_GRNIAnalysisList"
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            'Clear out any expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' With the default queue ordering, taking and re-adding Count items visits each
                ' item once, and Count is read once before the loop starts. Items expiring at or
                ' before now are not put back.
                If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(taken)
            Next

            'Find a match on cache items order by Latest First
            For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                ' A truncated item holds only its first MaxRows rows, so it can answer only a
                ' request with exactly the same three parameters.
                If item.IsMaxRows Then
                    'Count rows the same, find any end point with the same parameters
                    If ExactMatch(item.CurrencyID, CurrencyID) AndAlso
                            ExactMatch(item.SupplierID, SupplierID) AndAlso
                            ExactMatch(item.OrderFromDate, OrderFromDate) Then

                        r = item
                        Exit For
                    End If
                Else
                    'All rows, find datasource with the same parameters
                    If item.CurrencyID.HasValue Then
                        ' A full item loaded without a currency or supplier holds all of them, so
                        ' that check is skipped. Example: cached (Nothing, 5, d) serves a request
                        ' (2, 5, d), and 2 and 5 are then passed to ApplyLinq.
                        If Not ExactMatch(item.CurrencyID, CurrencyID) Then
                            Continue For
                        End If
                    End If
                    If item.SupplierID.HasValue Then
                        If Not ExactMatch(item.SupplierID, SupplierID) Then
                            Continue For
                        End If
                    End If
                    ' OrderFromDate is never passed to ApplyLinq, so it must always match.
                    If Not ExactMatch(item.OrderFromDate, OrderFromDate) Then
                        Continue For
                    End If

                    r = item
                    Exit For
                End If
            Next

            ' Cached items always have MasterData set, so Nothing here means no match was found.
            If r.MasterData Is Nothing Then
                ' This becomes the ID that CacheExists looks up.
                r.CacheItemID = DateTime.Now.Ticks
                r.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_GRNIAnalysisList)
                r.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_GRNIAnalysisList)
                r.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_GRNIAnalysisList)

                'Using the DB
                Dim conn As New Connection
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim iTable As New DataTable
                Dim startTicks = DateTime.Now.Ticks
                r.Parameters = r.SQLParameters
                Try
                    'Use the connection to the DB
                    Try
                        ' Shown only for a database load, but the outer Finally hides it on every
                        ' call.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        Dim openedConn = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        If Not openedConn Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        Dim cmd As New SqlClient.SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = r.QueryTimeout
                        cmd.CommandText = r.ProcName

                        'Add the parameters
                        cmd.Parameters.AddRange(r.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        'And get the data
                        iTable.BeginLoadData()
                        adapter.Fill(iTable)
                        iTable.EndLoadData()

                        'Maximum number of rows exceeded
                        If iTable.Rows.Count > r.MaxRows Then
                            r.IsMaxRows = True
                            ' A cap of 0 or less keeps an empty clone with the same columns, since
                            ' CopyToDataTable throws when there are no rows. Example: a cap of 500
                            ' and 620 rows gives 500 rows with IsMaxRows True.
                            iTable = If(r.MaxRows > 0, iTable.AsEnumerable.Take(r.MaxRows).CopyToDataTable, iTable.Clone())
                        End If

                        r.MasterData = iTable

                        'Nothing wrong so far
                        'Add to cache
                        CacheItemList.Add(r)
                        r.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        r.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        r.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    End Try
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load is returned as it is, skipping the max-rows handler and ApplyLinq.
                If Not r.Success Then
                    Return r
                End If
            End If

            'Got it, for data source caching only, apply Filter, Sort, and Aggregates here
            If r.IsMaxRows Then
                ' Runs for truncated items whether they were freshly loaded or taken from the
                ' cache.
                RENNONOR.HandleDALIsMaxRows?.Invoke(r)
            End If

            Return r.ApplyLinq(CurrencyID, SupplierID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
