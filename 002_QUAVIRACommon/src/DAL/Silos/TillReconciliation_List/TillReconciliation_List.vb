' Reads till reconciliation rows for a date range and an optional location through a stored
' procedure, and keeps the results in an in-memory cache of CacheItem objects. Get first drops
' expired entries and then looks for a cached item that can answer the request. A truncated result
' only matches all three parameters exactly, while a complete result can also answer any location
' when it was fetched with no location. On a miss it runs the procedure, trims the table to
' MaxRows, and caches the item. A successful answer always passes through ApplyLinq, which builds
' a new item with its own table filtered to the requested location.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation_List

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)()
        Friend Property CacheName As String = "TillReconciliation_List"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ReconciliationDateFrom As Date? = Nothing, Optional ReconciliationDateTo As Date? = Nothing, Optional LocationID As Integer? = Nothing) As CacheItem

            ' Starts as an uncached item for this request; it is kept when no cached entry
            ' matches, and the MasterData check below then decides whether the database is
            ' queried.
            Dim tmpCacheItem As New CacheItem(ReconciliationDateFrom, ReconciliationDateTo, LocationID)

            With tmpCacheItem
                .ProcName = "usp_GetTillReconciliation_List"
                .RootName = "TillReconciliation_List"
                .RootDisplayName = "TillReconciliation_List"
            End With

            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' The To bound is read once, so each item present at the start is taken one time
                ' and added back only while its ExpiryDateTime is still in the future, which drops
                ' expired entries.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Items with the latest expiry come first, so the most recently cached match wins.
                For Each cItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' A truncated table may lack rows for other locations, so it is reused only
                    ' when all three parameters match.
                    If cItem.IsMaxRows Then
                        If cItem.ReconciliationDateFrom.ExactMatch(ReconciliationDateFrom) AndAlso
                            cItem.ReconciliationDateTo.ExactMatch(ReconciliationDateTo) AndAlso
                            cItem.LocationID.ExactMatch(LocationID) Then
                            tmpCacheItem = cItem
                            Exit For
                        End If
                    Else
                        If Not cItem.ReconciliationDateFrom.ExactMatch(ReconciliationDateFrom) Then Continue For
                        If Not cItem.ReconciliationDateTo.ExactMatch(ReconciliationDateTo) Then Continue For
                        ' A cached location must match the request, but a complete result fetched
                        ' with no location serves any request; for example, a cached item with
                        ' LocationID Nothing answers LocationID 5, and ApplyLinq then keeps only
                        ' the rows for location 5.
                        If cItem.LocationID IsNot Nothing AndAlso Not cItem.LocationID.ExactMatch(LocationID) Then Continue For

                        tmpCacheItem = cItem

                        Exit For
                    End If
                Next

                If tmpCacheItem.MasterData Is Nothing Then

                    With tmpCacheItem
                        ' The current tick count becomes this entry's ID.
                        .CacheItemID = DateTime.Now.Ticks
                        .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTillReconciliation_List)
                        .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTillReconciliation_List)
                        .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTillReconciliation_List)
                    End With

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list each time it is read, so the command below
                    ' gets its own parameter objects, separate from the ones stored in Parameters.
                    tmpCacheItem.Parameters = tmpCacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = tmpCacheItem.QueryTimeout,
                            .CommandText = tmpCacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(tmpCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' while Fill loads the rows, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'Check number of rows returned versus MaxRows
                        Dim numRows As Integer = dt.Rows.Count
                        ' MaxRows is nullable, and when it is Nothing the comparison gives no True
                        ' result, so nothing is truncated; with MaxRows 500 and 620 rows returned,
                        ' the first 500 are kept and IsMaxRows is set.
                        If numRows > tmpCacheItem.MaxRows Then
                            tmpCacheItem.IsMaxRows = True

                            ' Take(0) would hand CopyToDataTable an empty sequence, which throws,
                            ' so a MaxRows of 0 keeps only an empty copy of the schema.
                            dt = If(tmpCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(tmpCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())
                        End If

                        tmpCacheItem.MasterData = dt
                        ' The item is cached only after the fill succeeds, so a failed query never
                        ' leaves an entry behind.
                        CacheItemList.Add(tmpCacheItem)

                        tmpCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch SQLEx As SqlException

                        tmpCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, SQLEx, False)

                    Catch Ex As Exception

                        tmpCacheItem.Finalise(webUserName, startTicks, Nothing, Ex, Nothing, False)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed query returns the unfiltered item with its error details instead of
                    ' passing it through ApplyLinq.
                    If Not tmpCacheItem.Success Then Return tmpCacheItem
                End If

                If tmpCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(tmpCacheItem)
                End If

                ' Filtering happens on a new item, so the cached table is never handed out or
                ' changed by a caller.
                Return tmpCacheItem.ApplyLinq(LocationID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Holds the three query parameters used both to call the procedure and to match cache entries,
    ''' along with the cached result table inherited from Framework.CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ReconciliationDateFrom As Date?
        Public Property ReconciliationDateTo As Date?
        Public Property LocationID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ReconciliationDateFrom", SqlDbType.Date, ParameterDirection.Input, ReconciliationDateFrom))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ReconciliationDateTo", SqlDbType.Date, ParameterDirection.Input, ReconciliationDateTo))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Always holds the same three parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ReconciliationDateFrom As Date?, ReconciliationDateTo As Date?, LocationID As Integer?)
            Me.ReconciliationDateFrom = ReconciliationDateFrom
            Me.ReconciliationDateTo = ReconciliationDateTo
            Me.LocationID = LocationID
        End Sub

        ''' <summary>
        ''' Builds a new item with the cached item's dates and metadata and the requested location;
        ''' MasterData is filtered from the cached table and never shared with it.
        ''' </summary>
        Public Function ApplyLinq(LocationID As Integer?) As CacheItem

            Dim newItem As New CacheItem(Me.ReconciliationDateFrom, Me.ReconciliationDateTo, Me.LocationID)

            newItem.LocationID = LocationID

            newItem.CacheItemID = Me.CacheItemID
            newItem.CacheExpiryMins = Me.CacheExpiryMins
            newItem.ExpiryDateTime = Me.ExpiryDateTime
            newItem.ProcName = Me.ProcName
            newItem.RootName = Me.RootName
            newItem.RootDisplayName = Me.RootDisplayName
            newItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim tmpResult As IEnumerable(Of DataRow)
                Try

                    ' Without a requested location every row is kept; with one, only rows whose
                    ' LOCATIONID column equals it are kept.
                    tmpResult = (From row In Me.MasterData
                                 Where Not newItem.LocationID.HasValue OrElse (newItem.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = newItem.LocationID)).Select(Function(row) row)
                    ' ToList runs the query inside the Try, so errors raised while reading rows
                    ' are wrapped as the LINQ filtering exception below.
                    tmpResult = tmpResult.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TillReconciliation_List", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, a
                ' schema-only clone of the cached table is returned instead.
                If tmpResult IsNot Nothing AndAlso tmpResult.Count > 0 Then
                    newItem.MasterData = tmpResult.CopyToDataTable
                Else
                    newItem.MasterData = Me.MasterData.Clone
                End If

            Else
                newItem.MasterData = Me.MasterData.Copy
            End If

            Return newItem

        End Function

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads LOCATIONID from here when it
    ''' filters rows.
    ''' </summary>
    Public Module Fields
        Public ADDEDBYINITIALS As String = "ADDEDBYINITIALS"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public CARDSACTUALBALANCE As String = "CARDSACTUALBALANCE"
        Public CARDSWRITEOFF As String = "CARDSWRITEOFF"
        Public CASHBANKED As String = "CASHBANKED"
        Public CASHWRITEOFF As String = "CASHWRITEOFF"
        Public CHEQUESBANKED As String = "CHEQUESBANKED"
        Public CHEQUESWRITEOFF As String = "CHEQUESWRITEOFF"
        Public CONFIRMEDBYINITIALS As String = "CONFIRMEDBYINITIALS"
        Public CONFIRMEDBYUID As String = "CONFIRMEDBYUID"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public TILLRECONCILIATIONID As String = "TILLRECONCILIATIONID"
        Public TOTALRECEIPTS As String = "TOTALRECEIPTS"
        Public TOTALSALES As String = "TOTALSALES"
    End Module

End Namespace
