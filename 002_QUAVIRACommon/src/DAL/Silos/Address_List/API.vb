Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.Address_List
''' <summary>
''' Loads a client's addresses through usp_GetAddress_List and keeps each result in an in-memory
''' cache matched by ClientID.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "Address_List"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' This proc returns a list of addresses for the selected client(s).
    ''' </summary>
    ''' <remarks>
    '''   If value null passed to ClientID value returned for all clients.
    ''' </remarks>
    Public Function [Get](Optional ClientID? As Integer = Nothing) As CacheItem

        ' If no cached entry matches, this item keeps a MasterData of Nothing, which triggers the
        ' database load below.
        Dim cachedItem As New CacheItem(ClientID) With {.ProcName = "usp_GetAddress_List",
                                                        .RootName = "Address_List",
                                                        .RootDisplayName = "Address_List"}

        Dim webUserName As String = Nothing
        LastActivityDateTime = Now

        Try 'manage the hour glass cursor.

            'Expire unwanted cache.
            CacheItemList = New BlockingCollection(Of CacheItem)(New ConcurrentQueue(Of CacheItem)(From i In CacheItemList Where i.ExpiryDateTime > Now))

            'does cache exist?
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
                'if previous call returned max rows then the rule for return required record has changed.
                If item.IsMaxRows Then
                    'for a max row return previous request then ClientID has to match.
                    If ExactMatch(item.ClientID, ClientID) Then
                        ' Entries are checked latest expiry first, so the most recently loaded
                        ' match wins.
                        cachedItem = item
                        Exit For
                    End If
                Else
                    'clientID match ?
                    If Not ExactMatch(item.ClientID, ClientID) Then
                        Continue For 'no.
                    End If
                    cachedItem = item
                    Exit For
                End If
            Next item

            'need to get master data.
            If cachedItem.MasterData Is Nothing Then

                ' The load time in ticks becomes the ID that CacheExists looks up.
                cachedItem.CacheItemID = Now.Ticks
                ' All three settings are read with the same key, so they stay in step for this
                ' silo.
                cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress_List)
                cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress_List)
                cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress_List)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim startTicks As Long = System.DateTime.Now.Ticks
                cachedItem.Parameters = cachedItem.SQLParameters
                Try
                    ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        'could not open connection.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'create, populate & execute command.
                    cmd = New SqlCommand With {
                                        .Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = cachedItem.QueryTimeout,
                                        .CommandText = cachedItem.ProcName}
                    ' SQLParameters builds new SqlParameter objects on each read. SqlClient
                    ' rejects a parameter that already belongs to another command.
                    cmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)

                    'Execute query.
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill, and EndLoadData re-checks them.
                    dataTable.BeginLoadData()
                    adapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    'do we need to cap the number of rows returned?
                    If dataTable.Rows.Count > cachedItem.MaxRows Then
                        cachedItem.IsMaxRows = True
                        ' Example: 1200 rows with MaxRows 1000 keeps the first 1000 in procedure
                        ' order and flags the item. Exactly MaxRows rows is not flagged.
                        dataTable = If(cachedItem.MaxRows > 0, dataTable.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable, dataTable.Clone())
                    End If

                    'assign output table.
                    cachedItem.MasterData = dataTable

                    'Add cachedItem to the cache expiry list.
                    CacheItemList.Add(cachedItem)

                    'report success.
                    cachedItem.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' On failure Finalise reports the error and nothing is added to the cache, so
                    ' the next call queries again.
                    cachedItem.Finalise(webUserName, startTicks, , , ex)

                Catch ex As Exception
                    cachedItem.Finalise(webUserName, startTicks, , ex)

                Finally
                    'Cleardown.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed load returns here and skips the max-rows notice.
                If Not cachedItem.Success Then
                    Return cachedItem
                End If
            End If

            ' do we need to notified the user that not all rows are being displayed?
            If cachedItem.IsMaxRows Then
                ' This also runs on cache hits, so every capped result served raises the notice.
                HandleDALIsMaxRows?.Invoke(cachedItem)
            End If

            Return cachedItem

        Finally
            ' Runs on every exit path, including cache hits, where the hour glass was never shown.
            HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
