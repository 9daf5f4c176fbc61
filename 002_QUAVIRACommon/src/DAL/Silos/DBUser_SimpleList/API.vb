Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_SimpleList
''' <summary>
''' Data access for usp_GetDBUser_SimpleList. Each fetched result is kept as a cached item, and
''' later calls filter that item rather than query again.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_SimpleList"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' set from Date.Now.Ticks when the data is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Any()
        End Get
    End Property

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' A False flag means no filter on that column, so a call with the defaults returns every row
    ''' up to MaxRows.
    ''' </summary>
    Public Function [Get](Optional IsAccountManager As Boolean = False, Optional IsActive As Boolean = False) As CacheItem
        Dim item As New CacheItem(IsAccountManager, IsActive)
        item.ProcName = "usp_GetDBUser_SimpleList"
        item.RootName = "DBUser_SimpleList"
        item.RootDisplayName = "DBUser_SimpleList"
        Const webUserName As String = Nothing
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Remove cache items beyond their expiry time as soon as possible so as not to consume memory
            Dim takenItem As CacheItem = Nothing
            For i As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            'Look for existing cache item to re-use
            'allows for given criteria to be any subset of the criteria used in the cache item,
            'as long as all other criteria match
            For Each cachedItem In From _item In CacheItemList Order By _item.ExpiryDateTime Descending
                If cachedItem.IsMaxRows Then
                    'if the proc has more than FindMaxRows, reuse cache if the criteria exactly match
                    'since selecting a subset would not reflect the fact that there are more rows than returned in the MaxRows table
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsAccountManager, IsAccountManager) AndAlso
                       QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) Then
                        item = cachedItem
                        Exit For
                    End If
                Else
                    'if the proc DOES NOT have more than FindMaxRows, reuse cache if the proc criteria is subset of the given criteria,
                    'since selecting can safely return all rows that meet the given criteria
                    If cachedItem.IsAccountManager AndAlso cachedItem.IsAccountManager <> IsAccountManager Then
                        Continue For
                    End If
                    If cachedItem.IsActive AndAlso cachedItem.IsActive <> IsActive Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached item matched, because a new
            ' CacheItem has no data until it is filled.
            If item.MasterData Is Nothing Then
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
                item.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
                item.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception, so it is recorded on the item by the
                    ' general Catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    'If dt.Rows.Count > item.MaxRows, take MaxRows and note it
                    Dim DataTableRowCount As Integer = dt.Rows.Count
                    ' When MaxRows is Nothing the comparison is not True, so every row is kept.
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and IsMaxRows limits later reuse to exact flag matches.
                    If DataTableRowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = If(item.MaxRows.Value > 0, dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If
                    item.MasterData = dt
                    ' Only a successful fill reaches this line, so a failed query never enters the
                    ' cache.
                    CacheItemList.Add(item)
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    conn.CloseConn() 'Always close the connection
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' On failure the unfiltered item carrying the error details is returned as it is.
                If item.Success = False Then Return item
            End If

            ' This runs for both fresh and reused truncated items, so the handler fires on every
            ' such call.
            If item.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            ' ApplyLinq builds a new item with its own table, so the caller never holds the cached
            ' instance or its DataTable.
            Return item.ApplyLinq(IsAccountManager, IsActive)
        Finally
            ' This runs on every exit, including cache hits where the hourglass was never shown.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
