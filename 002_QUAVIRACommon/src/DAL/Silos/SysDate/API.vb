' Returns the system date result from the usp_System_GetSysDate stored procedure, reusing an
' unexpired cached result when one exists. Each Get first drops expired items from the shared
' list, then returns the item with the latest expiry, or queries the database and adds the new
' result to the list. Failures are not thrown but passed to Finalise on the returned item. The
' hide-hourglass callback runs on every path, the show callback only when a query runs.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SysDate
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SysDate"

    ''' <summary>
    ''' Only Get removes expired items, so an expired item that has not yet been removed can still
    ''' give True.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Function [Get]() As CacheItem


        Dim CacheData = New CacheItem()


        CacheData.ProcName = "usp_System_GetSysDate"
        CacheData.RootName = "SysDate"
        CacheData.RootDisplayName = "SysDate"

        Dim webUserName As String = Nothing

        ' Set on every call, cache hits included.
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now


        Try


            ' Expired entries are cleared before a cached result is chosen.
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, and BlockingCollection's default queue is first in
                ' first out, so each item present at the start is taken once and only unexpired
                ' ones are added back; three items with one expired leave two.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Hands back the cached object itself, not a copy; an empty list leaves the new item,
            ' whose MasterData is Nothing, to trigger the query.
            For Each CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                CacheData = CacheItem
                Exit For
            Next

            If CacheData.MasterData Is Nothing Then

                ' This tick count is the ID that CacheExists searches for.
                CacheData.CacheItemID = DateTime.Now.Ticks
                CacheData.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetSysDate)
                CacheData.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetSysDate)
                CacheData.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetSysDate)


                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim _MasterDT As New DataTable

                Dim startTicks As Long = Date.Now.Ticks

                ' SQLParameters builds a fresh list on each read, so this list and the one added
                ' to the command are different objects.
                CacheData.Parameters = CacheData.SQLParameters

                Try

                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand() With {
                                    .Connection = conn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = CacheData.QueryTimeout,
                                    .CommandText = CacheData.ProcName
                                }
                    cmd.Parameters.AddRange(CacheData.SQLParameters.ToArray())

                    adapter.SelectCommand = cmd

                    _MasterDT.BeginLoadData()
                    adapter.Fill(_MasterDT)
                    _MasterDT.EndLoadData()

                    Dim rowCount = _MasterDT.Rows.Count

                    ' Keeps only the first MaxRows rows, e.g. MaxRows 100 with 150 rows gives 100
                    ' and sets IsMaxRows. With MaxRows 0, an empty table with the same columns is
                    ' kept.
                    Dim MaxRowsExceeded = rowCount > CacheData.MaxRows
                    If MaxRowsExceeded Then
                        CacheData.IsMaxRows = True
                        ' Clone covers MaxRows 0 or below because CopyToDataTable throws on an
                        ' empty sequence; a negative MaxRows is always exceeded, giving an empty
                        ' table.
                        _MasterDT = If(CacheData.MaxRows > 0, _MasterDT.AsEnumerable().Take(CacheData.MaxRows).CopyToDataTable(), _MasterDT.Clone())
                    End If

                    CacheData.MasterData = _MasterDT

                    ' A throw before this line leaves the cache unchanged.
                    CacheItemList.Add(CacheData)

                    CacheData.Finalise(webUserName, startTicks)


                Catch sqlex As SqlException

                    ' Errors reach Finalise instead of propagating, a failed connection open
                    ' included.
                    CacheData.Finalise(webUserName, startTicks, , , sqlex)

                Catch ex As Exception

                    CacheData.Finalise(webUserName, startTicks, , ex)

                Finally

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                    adapter.Dispose()

                End Try


                ' A failed query returns here, skipping the max-rows handler.
                If Not CacheData.Success Then
                    Return CacheData
                End If

            End If

            ' Also runs on cache hits, so each hit on a truncated item calls the handler again.
            If CacheData.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheData)
            End If


            Return CacheData

        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function


End Class
End Namespace
