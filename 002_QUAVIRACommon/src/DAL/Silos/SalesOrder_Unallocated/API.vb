' Returns unallocated sales orders for an optional ClientID, served from an in-memory cache when
' possible. Get first drops expired CacheItems from CacheItemList, then looks for an unexpired one
' with the same ClientID. Only if none is found does it call the stored procedure, cap the rows at
' the configured MaxRows, and add the new item to the cache. Failures come back as an unsuccessful
' CacheItem rather than an exception, and a truncated result, cached or fresh, is passed to
' HandleDALIsMaxRows.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_Unallocated
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

Friend Property CacheName As String = "SalesOrder_Unallocated"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' taken from Date.Now.Ticks at fill time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
    End Property


Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

    Dim cacheItem As New CacheItem(ClientID)
    cacheItem.ProcName = "usp_GetSalesOrder_Unallocated"
    cacheItem.RootName = "SalesOrder_Unallocated"
    cacheItem.RootDisplayName = "SalesOrder_Unallocated"

    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now

    Try

    ' Count is read once, and the default queue-backed collection re-adds at the back, so each
    ' item is taken once and kept only if unexpired: with 3 items, one expired, 2 remain.
    For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
    Next

    ' Latest expiry first; an item is used only when ExactMatch pairs its ClientID with the
    ' requested one, whether it was truncated or not.
    For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                cacheItem = item
                Exit For
            End If
        Else
            If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                Continue For
            End If
            cacheItem = item
            Exit For
        End If
    Next

    If cacheItem.MasterData Is Nothing Then

        cacheItem.CacheItemID = Date.Now.Ticks
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Unallocated)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Unallocated)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Unallocated)

        Dim conn As New Connection

        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter

        Dim resultsTable As New DataTable


        Dim startTicks As Long = Date.Now.Ticks

        ' SQLParameters builds a new list on each read, so the recorded parameters and those added
        ' to the command below are separate objects, and no SqlParameter ends up in two
        ' collections.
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
            resultsTable.BeginLoadData()
            adapter.Fill(resultsTable)
            resultsTable.EndLoadData()

            ' Example: MaxRows 500 with 720 rows returned keeps the first 500; MaxRows 0 uses
            ' Clone, because CopyToDataTable throws on an empty sequence.
            If resultsTable.Rows.Count > cacheItem.MaxRows Then
                cacheItem.IsMaxRows = True
                resultsTable = If(cacheItem.MaxRows > 0, resultsTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable(), resultsTable.Clone())
            End If

            cacheItem.MasterData = resultsTable
            ' Cached only after the fill succeeds, so a failed call leaves nothing cached.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(webUserName, startTicks)

        Catch ex As SqlException
            cacheItem.Finalise(webUserName, startTicks, sqlException:=ex)
        Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, exception:=ex)
        Finally
            If conn IsNot Nothing Then
                conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
        End Try
        ' Returns before the max-rows handler; the outer Finally still hides the hourglass.
        If Not cacheItem.Success Then
            Return cacheItem
        End If

    End If

    If cacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
    End If

    Return cacheItem

    Finally
        RENNONOR.HideDALHourGlass?.Invoke()
    End Try

End Function



End Class
End Namespace
