' Fetches the email list for one client statement through a stored procedure and keeps each
' successful result in a per-instance cache of CacheItem objects. Get first drops expired entries.
' It then reuses the first entry whose ClientStatementID matches, scanning from the latest expiry
' time. Only on a miss does it open a connection, fill a DataTable, cap it at the configured row
' count and add the new item to the cache. The show-hourglass callback runs only on the database
' path, but the hide callback runs on every call.
Namespace DAL.Silos.ClientStatement_EmailList
Public Class API

#Region "Cache"

    ''' <summary>
    ''' Supplied at construction and passed to OpenConn on every cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by all Get calls on this instance; Get adds only successfully filled items and
    ''' removes items only in its expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientStatement_EmailList"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Only stores the credentials; no connection is opened until Get misses the cache.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' ClientStatementID is both the cache key and the single procedure parameter, so calls with
    ''' the same value share one database result until it expires.
    ''' </summary>
    Public Function [Get](
        Optional ByVal ClientStatementID As Integer? = Nothing) As CacheItem

        ' Create the cache item for this method call.
        Dim currentCacheItem As New CacheItem(ClientStatementID)

        currentCacheItem.ProcName = "usp_GetClientStatement_EmailList"
        currentCacheItem.RootName = "ClientStatement_EmailList"
        currentCacheItem.RootDisplayName = "ClientStatement_EmailList"

        Dim webUserName As String = Nothing
        ' Stamped on every call, cache hits included.
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Clear any expired cache items from the cache list.
            For i As Integer = 1 To CacheItemList.Count
                ' VB reads the loop bound once, so exactly Count items are taken.
                ' BlockingCollection defaults to a FIFO queue, so live items go back at the tail
                ' and, with no other thread involved, each original item is examined once.
                ' Example: three items with one expired leave two. A failed TryTake leaves taken
                ' as Nothing, and AndAlso skips the re-add.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Latest expiry first, so the newest load wins among duplicates; both branches demand
            ' an exact ClientStatementID match, so a row-capped entry is reused under the same
            ' rule as a complete one.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.ClientStatementID, ClientStatementID) Then
                        currentCacheItem = item
                        Exit For
                    End If
                Else
                    ' Search for a cache item that matches the current method parameters.

                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientStatementID, ClientStatementID) Then
                        Continue For
                    End If

                    currentCacheItem = item
                    Exit For
                End If
            Next

            ' A cached item always got MasterData before it was added, so only the brand-new item
            ' takes this path.
            If currentCacheItem.MasterData Is Nothing Then
                ' Set up the current cache item based on the settings in the resource file specified against the database.
                currentCacheItem.CacheItemID = DateTime.Now.Ticks
                ' The tick count set just above is the ID CacheExists looks up; timeout, expiry
                ' minutes and row cap are read per procedure on each miss.
                currentCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientStatement_EmailList)
                currentCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientStatement_EmailList)
                currentCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientStatement_EmailList)

                ' Create objects needed to get information from the database.
                Dim conn As New DAL.Framework.Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter()
                Dim dt As New DataTable()
                Dim startTicks As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on every read, so the list kept in
                ' Parameters and those added to the command are separate, as a SqlParameter cannot
                ' sit in two command collections.
                currentCacheItem.Parameters = currentCacheItem.SQLParameters

                Try
                    ' Get the dynamic data from the database.
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception so the general Catch finalises the item
                    ' with ConnectionError and nothing is cached.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = currentCacheItem.QueryTimeout,
                        .CommandText = currentCacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    ' Constraint checks and index updates are suspended during Fill and done once
                    ' at EndLoadData.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' Example: MaxRows 500 and 620 rows keep the first 500 and flag the item. With
                    ' MaxRows 0, any rows give an empty table with the same columns, because
                    ' CopyToDataTable throws on an empty sequence and Clone copies only the
                    ' schema.
                    If dt.Rows.Count > currentCacheItem.MaxRows Then
                        currentCacheItem.IsMaxRows = True
                        dt = If(currentCacheItem.MaxRows > 0, dt.AsEnumerable.Take(currentCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If

                    currentCacheItem.MasterData = dt

                    ' Add the entry to the cache for use next time.
                    CacheItemList.Add(currentCacheItem)
                    ' Reached only when nothing above threw, so failed loads never enter the
                    ' cache.
                    currentCacheItem.Finalise(webUserName, startTicks)
                Catch sqlEx As SqlClient.SqlException
                    currentCacheItem.Finalise(webUserName, startTicks, sqlexception:=sqlEx)
                Catch ex As Exception
                    currentCacheItem.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns at once, skipping the row-cap callback.
                If Not currentCacheItem.Success Then
                    Return currentCacheItem
                End If
            End If

            ' Runs for cache hits too, so every call returning a capped result notifies the
            ' handler if one is set.
            If currentCacheItem.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)
            End If

            Return currentCacheItem
        Finally
            ' Runs on every return path, including cache hits where the show callback never ran.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class
End Namespace
