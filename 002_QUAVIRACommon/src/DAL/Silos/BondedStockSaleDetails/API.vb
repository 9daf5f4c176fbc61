' Serves bonded stock sale detail rows from an in-memory cache and falls back to the
' usp_GetBondedStockSaleDetails stored procedure when nothing cached fits. Get first drops expired
' entries. It then looks for a cached item that can answer the request, and only on a miss does it
' open a connection, fill a DataTable, cap it at MaxRows and add it to CacheItemList. A hit or a
' fresh fetch is then narrowed by CacheItem.ApplyLinq on ClientID and LocationID, so a successful
' call hands back a filtered copy rather than the cached item. The cache belongs to this instance,
' so separate API objects keep separate entries.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleDetails

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Cache of fetched results held by this instance; BlockingCollection is thread-safe, so
        ''' the purge loop can take and re-add items while other calls read it.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "BondedStockSaleDetails"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region "Methods"

        Public Function [Get](Optional ClientID As Integer? = Nothing,
                              Optional LocationID As Integer? = Nothing,
                              Optional SalesOrderLineID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(ClientID, LocationID, SalesOrderLineID)

            result.ProcName = "usp_GetBondedStockSaleDetails"
            result.RootName = "BondedStockSaleDetails"
            result.RootDisplayName = "BondedStockSaleDetails"

            Dim [error] As String = Nothing
            Dim q As Long

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'purge expired items
                Dim purgeCount As Integer = CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once.
                ' Live items go back on the end and expired ones are not re-added. Example: 4
                ' items with 1 expired gives 4 takes and 3 re-adds.
                For purgeIndex As Integer = 1 To purgeCount
                    Dim queuedItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(queuedItem) Then Exit For
                    If queuedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(queuedItem)
                Next

                'find any potential matches
                For Each potentialItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Entries are tried latest-expiry first. A capped entry holds only part of its
                    ' rows, so it can answer only a request with the same three arguments.
                    If potentialItem.IsMaxRows Then
                        'if a MaxRows cached item we have to do an exact match search
                        If ExactMatch(potentialItem.ClientID, ClientID) AndAlso
    ExactMatch(potentialItem.LocationID, LocationID) AndAlso
    ExactMatch(potentialItem.SalesOrderLineID, SalesOrderLineID) Then
                            result = potentialItem
                            Exit For
                        End If
                    Else
                        'not a MaxRows cached item so see if it is wide enough for a match
                        If potentialItem.ClientID IsNot Nothing AndAlso
    Not ExactMatch(potentialItem.ClientID, ClientID) Then
                            Continue For
                        End If
                        If potentialItem.LocationID IsNot Nothing AndAlso
    Not ExactMatch(potentialItem.LocationID, LocationID) Then
                            Continue For
                        End If
                        ' An entry with ClientID or LocationID of Nothing holds rows for every
                        ' value, and ApplyLinq narrows them later. SalesOrderLineID must match
                        ' here because ApplyLinq does not filter on it.
                        If Not ExactMatch(potentialItem.SalesOrderLineID, SalesOrderLineID) Then
                            Continue For
                        End If
                        result = potentialItem
                        Exit For
                    End If
                Next

                'if we've not got a potential match then go to the db.
                If result.MasterData Is Nothing Then

                    'initialise
                    result.CacheItemID = Date.Now.Ticks
                    ' A miss shows as MasterData still being Nothing, since entries are added only
                    ' after a table is set. The tick value becomes the ID that CacheExists looks
                    ' up. Timeout, expiry and row cap come per procedure from the data layer.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockSaleDetails)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockSaleDetails)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockSaleDetails)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable

                    ' q marks the query start in ticks and is passed to Finalise.
                    q = Date.Now.Ticks
                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            cmd = New SqlCommand With {.Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = result.QueryTimeout,
            .CommandText = result.ProcName}

                            ' SQLParameters builds a new list on each read, so the command gets
                            ' SqlParameter objects separate from those in result.Parameters. One
                            ' SqlParameter cannot sit in two parameter collections.
                            Call cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adapter.SelectCommand = cmd

                            ' BeginLoadData suspends notifications, index upkeep and constraint
                            ' checks while Fill loads, and EndLoadData restores them.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            'strip out excess rows if MaxRows specified
                            Dim rows As Integer = dt.Rows.Count
                            ' A MaxRows of Nothing makes this comparison Nothing, which counts as
                            ' False, so the table stays uncapped. Example: MaxRows 500 with 620
                            ' rows sets IsMaxRows and keeps the first 500.
                            If rows > result.MaxRows Then
                                result.IsMaxRows = True
                                ' If MaxRows is 0, an empty table with the same columns is kept.
                                dt = If(result.MaxRows.Value > 0, dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, dt.Clone())
                            End If

                            result.MasterData = dt
                            ' Only a filled table reaches the cache. A failed open or query throws
                            ' before this line, so nothing is cached for it.
                            Call CacheItemList.Add(result)
                            Call result.Finalise([error], q, Nothing, Nothing, Nothing, False)
                        Else
                            ' Raised as an exception so a connection failure goes through the same
                            ' Finalise path as query errors.
                            Throw New Exception(conn.ConnectionError)
                        End If

                    Catch ex As SqlException
                        ' Failures are recorded on the result through Finalise instead of
                        ' propagating. SQL errors go in a separate argument from other exceptions.
                        Call result.Finalise([error], q, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        Call result.Finalise([error], q, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'if error simply return
                    If Not result.Success Then Return result

                End If

                ' This runs on cache hits as well as fresh fetches, so a capped entry is reported
                ' again each time it is served.
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                ' The caller receives a new CacheItem with its own table, so the cached MasterData
                ' is left as it was.
                Return result.ApplyLinq(ClientID, LocationID)

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
