' Reads the Sage event log through a stored procedure and keeps the result in an in-memory cache,
' so repeat reads skip the database. Get first drops cached items whose ExpiryDateTime has passed
' and returns the newest remaining one. Only when none remains does it load afresh, using the
' timeout, expiry and row cap from the data layer's per-procedure settings. A loaded table larger
' than the cap is cut down and flagged, and the max-rows callback fires for flagged results,
' whether fresh or cached. The procedure takes no parameters, so CacheItem's parameter lists are
' always empty.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Silos.EventLog_Overnight
Imports System.Reflection

Namespace DAL.Silos.EventLog_Sage

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Filled only by successful loads in Get and pruned there on each call; the cache-clearing
        ''' routines in EventLog_Notes and EventLog_Overnight also empty it.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_Sage"

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.AsEnumerable.Any(Function(item) item.CacheItemID = id))
            End Get
        End Property

        Public Function [Get]() As CacheItem

            Dim processrslt As New CacheItem With {
                .ProcName = "usp_GetEventLog_Sage",
                .RootName = "EventLog_Sage",
                .RootDisplayName = "EventLog_Sage"
            }
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' Cycles every item once. The default queue-backed store takes from the front and
                ' Add puts survivors at the back, and the loop bound is read before the first
                ' pass. For example, three items with one expired leave two.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' Takes the item with the latest expiry. A cached item always carries the table
                ' set by the successful load that cached it, so it skips the load below. With no
                ' items left, the freshly built item above is kept.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    processrslt = cachedItem
                    Exit For
                Next
                If processrslt.MasterData Is Nothing Then
                    ' Ticks serve as the id; two loads in the same tick would share one, and
                    ' CacheExists still reports True for it.
                    processrslt.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, cache lifetime and row cap all come from the data layer's
                    ' settings for this one procedure.
                    processrslt.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetEventLog_Sage)
                    processrslt.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetEventLog_Sage)
                    processrslt.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetEventLog_Sage)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim sqlDT As New DataTable
                    Dim startTicks = DateTime.Now.Ticks
                    processrslt.Parameters = processrslt.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = processrslt.QueryTimeout
                        cmd.CommandText = processrslt.ProcName
                        ' SQLParameters builds a new list on each read, so the command gets
                        ' parameter objects distinct from those stored in Parameters above.
                        cmd.Parameters.AddRange(processrslt.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' Load mode suspends notifications and index upkeep while Fill adds the
                        ' rows.
                        sqlDT.BeginLoadData()
                        adapter.Fill(sqlDT)
                        sqlDT.EndLoadData()
                        Dim _actualrows = sqlDT.Rows.Count
                        ' Keeps the first MaxRows rows and flags truncation, e.g. 1,200 rows with
                        ' MaxRows 1,000 caches rows 1 to 1,000. A MaxRows below one keeps an
                        ' empty table with the same columns.
                        If _actualrows > processrslt.MaxRows Then
                            processrslt.IsMaxRows = True
                            sqlDT = If(processrslt.MaxRows > 0, sqlDT.AsEnumerable.Take(processrslt.MaxRows).CopyToDataTable, sqlDT.Clone())
                        End If
                        processrslt.MasterData = sqlDT
                        ' Only a successful fill reaches this Add, so a failed load is never
                        ' served from the cache.
                        CacheItemList.Add(processrslt)
                        processrslt.Finalise(webUserName, startTicks, , , , False)

                    Catch ex As SqlException
                        processrslt.Finalise(webUserName, startTicks, , , ex, False)
                    Catch ex As Exception
                        processrslt.Finalise(webUserName, startTicks, , ex, , False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed load, as marked by Finalise, returns here without reaching the
                    ' max-rows callback.
                    If processrslt.Success = False Then Return processrslt
                End If
                ' Also runs on a cache hit whose stored item was truncated, so the callback fires
                ' on every read of that item, not only when it was loaded.
                If processrslt.IsMaxRows = True Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(processrslt)
                End If
                Return processrslt
            Finally
                ' Runs on every call, including cache hits where this method never showed the
                ' hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Sage cache entry for a procedure with no parameters.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)

                Return parameters

            End Get
        End Property

        ''' <summary>
        ''' Assigning to the property's own name sets its return value, so each read returns a
        ''' separate list holding SQLParameters' items, here none.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                LinqParameters = New List(Of SqlParameter)
                LinqParameters.AddRange(SQLParameters)

            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each member holds a string equal to its own name.
    ''' </summary>
    Public Module Fields

        Public EVENTLOGID As String = "EVENTLOGID"
        Public EVENTSECONDS As String = "EVENTSECONDS"
        Public ISNOTQUEUED As String = "ISNOTQUEUED"
        Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
        Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
        Public SCHEDULENAME As String = "SCHEDULENAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public USERNAME As String = "USERNAME"
        Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
        Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
        Public ISALLPENDING As String = "ISALLPENDING"
        Public ISCRITICALERROR As String = "ISCRITICALERROR"
        Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
        Public SCHEDULERNAME As String = "SCHEDULERNAME"

    End Module

End Namespace
