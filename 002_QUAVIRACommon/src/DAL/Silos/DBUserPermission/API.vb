' Returns the permission rows for a user name from usp_Permissions_GetDBUserPermission, serving
' them from an in-memory cache when a live entry fits. Get first drops expired entries from
' CacheItemList, then scans what remains, newest expiry first, for a match. Only when no match
' holds data does it open a connection, fill a DataTable, trim it to MaxRows and add the new entry
' to the cache. Failures are recorded on the CacheItem through Finalise, and the item is returned
' at once without being cached. Results that were cut down raise HandleDALIsMaxRows.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.DBUserPermission
Public Class API

#Region "Properties"

    ''' <summary>
    ''' Set once in the constructor and used by every uncached query.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBUserPermission"

    ''' <summary>
    ''' Default property, so api(id) is True when any cached entry carries that CacheItemID; IDs are
    ''' the Date.Now.Ticks value stamped when the entry was queried.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' UserName may be Nothing; it becomes both the match key for cached entries and the
    ''' procedure's UserName parameter.
    ''' </summary>
    Public Function [Get](Optional UserName As String = Nothing) As CacheItem

        ' Starts as a new item with no MasterData; it is replaced if a cached entry matches, so
        ' MasterData being Nothing later means a cache miss.
        Dim objCacheItem As New CacheItem(UserName)
        objCacheItem.ProcName = "usp_Permissions_GetDBUserPermission"
        objCacheItem.RootName = "DBUserPermission"
        objCacheItem.RootDisplayName = "DBUserPermission"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Clear out expired CacheItems
            Dim itemCount As Integer = CacheItemList.Count
            ' Takes exactly as many items as the count read beforehand and re-adds only the
            ' unexpired ones. For example, with 3 entries of which 1 has expired, there are 3
            ' takes and 2 re-adds, leaving 2.
            For i As Integer = 1 To itemCount
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            ' Get the newest related CacheItem (match criteria last)
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry is reused only when ExactMatch accepts the user names; a
                ' complete entry is reused when UserName compares equal under VB's = operator.
                If cachedItem.IsMaxRows Then
                    If ExactMatch(cachedItem.UserName, UserName) Then
                        objCacheItem = cachedItem
                        Exit For
                    End If
                ElseIf cachedItem.UserName = UserName Then
                    objCacheItem = cachedItem
                    Exit For
                End If
            Next

            ' Check for no data
            If objCacheItem.MasterData Is Nothing Then
                ' The tick value becomes the entry's ID, which CacheExists looks up.
                objCacheItem.CacheItemID = Date.Now.Ticks
                objCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                objCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                objCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
                Dim conn As New Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Int64 = Date.Now.Ticks
                ' SQLParameters builds a new list on each read, so the list recorded here and the
                ' one added to the command hold separate SqlParameter objects; ADO.NET does not
                ' let one parameter belong to two commands' collections.
                objCacheItem.Parameters = objCacheItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    sqlCommand = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = objCacheItem.QueryTimeout,
                        .CommandText = objCacheItem.ProcName
                        }
                    sqlCommand.Parameters.AddRange(objCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = sqlCommand
                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' Fill loads the rows; EndLoadData turns them back on.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count
                    ' For example, with MaxRows 100 and 150 rows returned, IsMaxRows is set and
                    ' the first 100 rows are kept. With MaxRows 0, Clone keeps the columns but no
                    ' rows, since CopyToDataTable throws on an empty sequence.
                    If rowCount > objCacheItem.MaxRows Then
                        objCacheItem.IsMaxRows = True
                        dt = If(objCacheItem.MaxRows > 0, dt.AsEnumerable.Take(objCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If
                    objCacheItem.MasterData = dt
                    ' Only reached when Fill succeeded, so failed queries never enter the cache.
                    CacheItemList.Add(objCacheItem)
                    objCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    objCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    objCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed query returns here, before the max-rows event.
                If Not objCacheItem.Success Then Return objCacheItem
            End If

            ' Fire event if cache item contains maximum rows
            If objCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(objCacheItem)

            Return objCacheItem
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace
