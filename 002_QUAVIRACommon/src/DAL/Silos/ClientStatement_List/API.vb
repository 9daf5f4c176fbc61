' Loads the client statement list through a stored procedure filtered by thirteen search values
' and caches each successful result per instance. Get sweeps out expired entries, then looks for a
' reusable entry. A row-capped entry must match every value exactly. A complete entry may also
' serve requests that differ on the nine values later handed to ApplyLinq. On a miss Get fills,
' caps and caches a new DataTable, and the chosen item is returned through ApplyLinq with the
' request's own values.
Namespace DAL.Silos.ClientStatement_List
Public Class API

#Region "Cache"

    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Holds only successfully filled items; Get removes entries only in its expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientStatement_List"
    ''' <summary>
    ''' True when any cached item has this ID; IDs are the tick counts assigned on each miss.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Properties"

    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' Omitted Boolean filters are False, so passing False and omitting a flag make the same
    ''' request.
    ''' </summary>
    Public Function [Get](
        Optional ByVal DBSearchText As String = Nothing,
        Optional ByVal FromDate As Date? = Nothing,
        Optional ByVal ToDate As Date? = Nothing,
        Optional ByVal ClientID As Integer? = Nothing,
        Optional ByVal ClientTypeID As Integer? = Nothing,
        Optional ByVal IsNotSent As Boolean = Nothing,
        Optional ByVal FilterDirectDebitScheduleTypeID As Integer? = Nothing,
        Optional ByVal IsNotWWAgency As Boolean = Nothing,
        Optional ByVal IsWWAgency As Boolean = Nothing,
        Optional ByVal AccountManagerUID As Integer? = Nothing,
        Optional ByVal LastSaleLocationID As Integer? = Nothing,
        Optional ByVal HasPositiveStatementBalance As Boolean = Nothing,
        Optional ByVal HasStatementContact As Boolean = Nothing) As CacheItem

        ' Create the cache item for this method call.
        Dim currentCacheItem As New CacheItem(DBSearchText, FromDate, ToDate, ClientID, ClientTypeID, IsNotSent, FilterDirectDebitScheduleTypeID, IsNotWWAgency, IsWWAgency, AccountManagerUID, LastSaleLocationID, HasPositiveStatementBalance, HasStatementContact)

        currentCacheItem.ProcName = "usp_GetClientStatement_List"
        currentCacheItem.RootName = "ClientStatement_List"
        currentCacheItem.RootDisplayName = "ClientStatement_List"

        Dim webUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Clear any expired cache items from the cache list.
            For i As Integer = 1 To CacheItemList.Count
                Dim removedItem As CacheItem = Nothing
                ' VB reads the loop bound once, so at most Count items are taken. The loop stops
                ' early if TryTake finds the list empty, for example when another thread emptied
                ' it. Live items go back at the tail of the default FIFO queue.
                If Not CacheItemList.TryTake(removedItem) Then Exit For
                If removedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(removedItem)
            Next

            ' Entries expiring latest are tried first, so among several matches the newest load
            ' wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    ' A capped entry lacks rows beyond MaxRows, so it is reused only for an
                    ' identical request; a request that differs could need rows it dropped.
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FromDate, FromDate) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ToDate, ToDate) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotSent, IsNotSent) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterDirectDebitScheduleTypeID, FilterDirectDebitScheduleTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotWWAgency, IsNotWWAgency) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.IsWWAgency, IsWWAgency) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.LastSaleLocationID, LastSaleLocationID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.HasPositiveStatementBalance, HasPositiveStatementBalance) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.HasStatementContact, HasStatementContact) Then
                        currentCacheItem = item
                        Exit For
                    End If
                Else
                    ' Search for a cache item that matches the current method parameters.
                    If item.DBSearchText <> DBSearchText Then
                        Continue For
                    End If

                    ' FromDate, ToDate and, further down, FilterDirectDebitScheduleTypeID need an
                    ' exact match; none of them is passed to ApplyLinq at the end.
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.FromDate, FromDate) Then
                        Continue For
                    End If

                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ToDate, ToDate) Then
                        Continue For
                    End If

                    ' A cached Nothing accepts any requested ID; a cached value is kept only if
                    ' ExactMatch accepts the request's value. Example: an entry loaded with
                    ' ClientID Nothing passes here for a request with ClientID 42. The same rule
                    ' applies to ClientTypeID, AccountManagerUID and LastSaleLocationID.
                    If item.ClientID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If

                    If item.ClientTypeID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientTypeID, ClientTypeID) Then
                        Continue For
                    End If

                    ' A flag that was True on the cached load requires True in the request, while
                    ' a cached False accepts either. Example: an entry with IsNotSent False passes
                    ' for a request with IsNotSent True. The other three flags below follow the
                    ' same rule.
                    If item.IsNotSent AndAlso item.IsNotSent <> IsNotSent Then
                        Continue For
                    End If

                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterDirectDebitScheduleTypeID, FilterDirectDebitScheduleTypeID) Then
                        Continue For
                    End If

                    If item.IsNotWWAgency AndAlso item.IsNotWWAgency <> IsNotWWAgency Then
                        Continue For
                    End If

                    If item.IsWWAgency AndAlso item.IsWWAgency <> IsWWAgency Then
                        Continue For
                    End If

                    If item.AccountManagerUID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.AccountManagerUID, AccountManagerUID) Then
                        Continue For
                    End If

                    If item.LastSaleLocationID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.LastSaleLocationID, LastSaleLocationID) Then
                        Continue For
                    End If

                    If item.HasPositiveStatementBalance AndAlso item.HasPositiveStatementBalance <> HasPositiveStatementBalance Then
                        Continue For
                    End If

                    If item.HasStatementContact AndAlso item.HasStatementContact <> HasStatementContact Then
                        Continue For
                    End If

                    ' Every check passed, so the first acceptable entry in expiry order is reused.
                    currentCacheItem = item
                    Exit For
                End If
            Next

            ' Only the brand-new item reaches this path, since cached items got MasterData before
            ' being added.
            If currentCacheItem.MasterData Is Nothing Then
                ' Set up the current cache item based on the settings in the resource file specified against the database.
                currentCacheItem.CacheItemID = DateTime.Now.Ticks
                ' The tick count just assigned is the ID CacheExists looks for; the three limits
                ' are read per procedure on every miss.
                currentCacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientStatement_List)
                currentCacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientStatement_List)
                currentCacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientStatement_List)

                ' Create objects needed to get information from the database.
                Dim conn As New DAL.Framework.Connection()
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter()
                Dim dt As New DataTable()
                Dim startTicks As Long = DateTime.Now.Ticks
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

                    ' Example: MaxRows 1000 and 1200 rows keep the first 1000 and flag the item.
                    ' With MaxRows 0, any rows give an empty table with the same columns, as
                    ' CopyToDataTable would throw on zero rows.
                    If dt.Rows.Count > currentCacheItem.MaxRows Then
                        currentCacheItem.IsMaxRows = True
                        dt = If(currentCacheItem.MaxRows > 0, dt.AsEnumerable.Take(currentCacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If

                    ' Reached only when nothing above threw, so only filled tables are cached and
                    ' later reused.
                    currentCacheItem.MasterData = dt

                    ' Add the entry to the cache for use next time.
                    CacheItemList.Add(currentCacheItem)
                    currentCacheItem.Finalise(webUserName, startTicks)
                Catch sqlEx As SqlClient.SqlException
                    currentCacheItem.Finalise(webUserName, startTicks, sqlexception:=sqlEx)
                Catch ex As Exception
                    currentCacheItem.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Runs after success or either Catch, so the connection and adapter are always
                    ' released.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load is returned as is, without the row-cap callback or ApplyLinq.
                If Not currentCacheItem.Success Then
                    Return currentCacheItem
                End If
            End If

            ' Runs for cache hits too.
            If currentCacheItem.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)
            End If

            ' The request's values, not those stored on the reused entry, go to ApplyLinq. They
            ' are the nine values that the loose match above lets differ from the entry's own.
            Return currentCacheItem.ApplyLinq(ClientID, ClientTypeID, IsNotSent, IsNotWWAgency, IsWWAgency, AccountManagerUID, LastSaleLocationID, HasPositiveStatementBalance, HasStatementContact)
        Finally
            ' Runs on every return path, including cache hits where the show callback never ran.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
