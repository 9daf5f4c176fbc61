' Returns the result of one stored procedure, filtered by an optional ClientID, from a cache that
' lives in each API instance. Get purges expired items from CacheItemList and then reuses the
' first match in latest-expiry order. Only on a miss does it open a connection with the
' constructor's credentials, fill a DataTable, cap it at MaxRows and add the new item to the list.
' CacheExists reads the same list by CacheItemID. The RENNONOR hooks for the hourglass and for
' max-rows handling are called only when assigned.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientReceipt_Unallocated
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all Get calls on this instance. BlockingCollection permits concurrent TryTake and
    ''' Add, and its default queue storage returns items in the order they were added.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientReceipt_Unallocated"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean 'Used for dev/testing and block/wait processes
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' ClientID may be Nothing; it is then still used as the cache key and as the parameter value
    ''' sent to the procedure.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem
        Dim sqlItem, oldItem As CacheItem
        'Get object, check cache and then in-memory
        sqlItem = New CacheItem(ClientID)

        'Define object
        sqlItem.ProcName = "usp_GetClientReceipt_Unallocated"
        sqlItem.RootName = "ClientReceipt_Unallocated"
        sqlItem.RootDisplayName = "ClientReceipt_Unallocated"
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now()
        Try
            'Remove old entries from the cache
            For i As Integer = 1 To Me.CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once,
                ' and only unexpired ones go back at the tail. With three items of which one has
                ' expired, two remain.
                If Not Me.CacheItemList.TryTake(oldItem) Then Exit For
                If oldItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(oldItem)
            Next
            'Check in-memory
            For Each oldItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items are scanned latest expiry first, and both branches stop at the first
                ' ClientID match, so IsMaxRows does not affect which item is reused.
                If oldItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(oldItem.ClientID, ClientID) Then
                        sqlItem = oldItem
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(oldItem.ClientID, ClientID) Then Continue For
                    sqlItem = oldItem
                    Exit For
                End If
            Next

            ' A reused item already holds MasterData, so this block runs only on a cache miss.
            ' There sqlItem is still the new item, and it gets the current tick count as the ID
            ' that CacheExists looks up.
            If sqlItem.MasterData Is Nothing Then
                'Check db
                sqlItem.CacheItemID = Date.Now.Ticks
                sqlItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientReceipt_Unallocated)
                sqlItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientReceipt_Unallocated)
                sqlItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientReceipt_Unallocated)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                ' Each read of SQLParameters builds a new list, so Parameters and the command
                ' receive separate lists.
                sqlItem.Parameters = sqlItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                          .CommandType = CommandType.StoredProcedure,
                                                          .CommandTimeout = sqlItem.QueryTimeout,
                                                          .CommandText = sqlItem.ProcName}
                    cmd.Parameters.AddRange(sqlItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    'Call proc
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    ' With MaxRows 500 and 520 rows, the first 500 are kept. With MaxRows 0 and
                    ' any rows, an empty table with the same columns is kept.
                    If (dt.Rows.Count > sqlItem.MaxRows) Then
                        sqlItem.IsMaxRows = True
                        dt = If(CInt(sqlItem.MaxRows) > 0, dt.AsEnumerable.Take(CInt(sqlItem.MaxRows)).CopyToDataTable, dt.Clone())
                    End If

                    'Add data to the latest approach object
                    sqlItem.MasterData = dt

                    ' Reached only when open, fill and trimming all succeeded, so an item whose
                    ' fetch threw is never cached and the next call queries again.
                    Me.CacheItemList.Add(sqlItem)
                    sqlItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlClient.SqlException
                    sqlItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    sqlItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' When Success is false the item goes straight back to the caller, skipping the
                ' max-rows handler.
                If Not sqlItem.Success Then Return sqlItem
            End If

            If sqlItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(sqlItem)
            End If

            Return sqlItem
        Finally
            ' Runs on every exit path, cache hits included, even though the show hook is invoked
            ' only on the database path.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
