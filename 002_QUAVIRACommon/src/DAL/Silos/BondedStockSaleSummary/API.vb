Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleSummary
''' <summary>
''' Fetches bonded stock sale summaries from a stored procedure, caches the row sets and narrows
''' them for each request.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedStockSaleSummary"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' HasStock False, the default, means no stock filter; True keeps only rows with HASSTOCK true.
    ''' </summary>
    Public Function [Get](Optional LocationID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional HasStock As Boolean = Nothing) As CacheItem
        Dim requestItem As New CacheItem(LocationID, SalesOrderLineID, HasStock)
        requestItem.ProcName = "usp_GetBondedStockSaleSummary"
        requestItem.RootName = "BondedStockSaleSummary"
        requestItem.RootDisplayName = "BondedStockSaleSummary"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Cache disposal
            Dim purgeNow As Date = Date.Now
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > purgeNow Then
                    CacheItemList.Add(taken)
                End If
            Next

            'Cache examination
            For Each exitem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Newest expiry is scanned first, so the latest qualifying fetch wins. A truncated
                ' item lacks rows, so it answers only the identical request.
                If exitem.IsMaxRows Then
                    'If GetMaxRows had been applied, so no specific criteria qualification is possible, enforce entire parent object criteria match
                    If GeneralHelpers.ExactMatch(exitem.LocationID, LocationID) AndAlso _
                       GeneralHelpers.ExactMatch(exitem.SalesOrderLineID, SalesOrderLineID) AndAlso _
                       GeneralHelpers.ExactMatch(exitem.HasStock, HasStock) Then
                        requestItem = exitem
                        Exit For
                    End If
                Else
                    'If GetMaxRows had not been applied, so criteria qualification is possible, qualify by specific criteria
                    If exitem.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(exitem.LocationID, LocationID) Then
                        Continue For
                    End If
                    If exitem.SalesOrderLineID.HasValue AndAlso Not GeneralHelpers.ExactMatch(exitem.SalesOrderLineID, SalesOrderLineID) Then
                        Continue For
                    End If
                    ' A HasStock False item holds all rows and covers both values; a True item
                    ' covers only True.
                    If exitem.HasStock AndAlso exitem.HasStock <> HasStock Then
                        Continue For
                    End If

                    requestItem = exitem
                    Exit For
                End If
            Next

            'Parent cache item could not be found in cache, so go to database
            If requestItem.MasterData Is Nothing Then

                ' Two fetches in the same tick share an id, and CacheExists still reports True for
                ' it.
                requestItem.CacheItemID = DateTime.Now.Ticks
                requestItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary)
                requestItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary)
                requestItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSaleSummary)

                Dim conn As New Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                requestItem.Parameters = requestItem.SQLParameters

                Try

                    ' The outer Finally hides the hourglass on every exit, even on cache hits
                    ' where it was never shown.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' This is caught below and recorded on the returned item, so a failed open
                    ' comes back on the item rather than being thrown.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = requestItem.QueryTimeout,
                        .CommandText = requestItem.ProcName}

                    'Add parameters to command which were previously generated by SQLParameters property
                    cmd.Parameters.AddRange(requestItem.SQLParameters.ToArray())

                    'Open data adapter to command
                    adapter.SelectCommand = cmd

                    'Fill data table by data adapter
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' Example: MaxRows 500 with 620 rows keeps the first 500 and sets IsMaxRows.
                    ' Without a MaxRows value the comparison is not True, so nothing is capped.
                    If dt.Rows.Count > requestItem.MaxRows Then
                        requestItem.IsMaxRows = True
                        dt = (From row In dt
                              Take requestItem.MaxRows.Value).CopyToDataTable
                    End If

                    ' Failures skip the Add, so the next call tries the database again.
                    requestItem.MasterData = dt

                    'Add cache item into cache item list
                    CacheItemList.Add(requestItem)

                    requestItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException

                    ' SQL errors take their own Finalise argument, apart from other exceptions.
                    requestItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    requestItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()

                End Try

                'If parent cache item (even if an empty shell) failed the first time the database was tried, throw the failure back immediately
                If Not requestItem.Success Then Return requestItem

            End If

            'Maxrows error
            If requestItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(requestItem)

            'Now filter the return row set with Linq to give the caller the final result set it asked for
            Return requestItem.ApplyLinq(LocationID, SalesOrderLineID, HasStock)

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function


End Class
End Namespace
