' Serves the broking stock combined list through a per-instance in-memory cache in front of the
' usp_GetBrokingStock_CombinedList stored procedure. API.Get first drops expired entries, then
' looks for a cached CacheItem whose filters can serve the request. On a miss it runs the
' procedure with all five filters, cuts the result to the configured row limit and queues the new
' item. Either way the chosen item's ApplyLinq narrows a copy of its MasterData to the requested
' ClientID, LocationID, ProductID and Vintage, so callers never receive the cached table itself.
' FilterRegionID is never filtered in memory, so a cached item is reused only when its
' FilterRegionID passes ExactMatch against the request.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Silos.BrokingStock_CombinedList

Namespace DAL.Silos.BrokingStock_CombinedList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared cache for this API instance. BlockingCollection defaults to a ConcurrentQueue, so
        ''' items come out in the order they were added. An item joins only after its MasterData is
        ''' filled.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "BrokingStock_CombinedList"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Every argument is both a procedure parameter and a cache key, and Nothing leaves that
        ''' field unfiltered. Returns the new CacheItem made by ApplyLinq. When the database call
        ''' fails, it returns the request item itself, with its failure recorded by Finalise.
        ''' </summary>
        Public Function [Get](Optional ClientID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional Vintage As Integer? = Nothing, Optional FilterRegionID As Integer? = Nothing) As CacheItem

            ' Request item: it stays the result unless a cached item is found below, and it
            ' becomes the new cache entry on a miss.
            Dim CacheItem As New CacheItem(ClientID, LocationID, ProductID, Vintage, FilterRegionID)

            CacheItem.ProcName = "usp_GetBrokingStock_CombinedList"

            CacheItem.RootName = "BrokingStock_CombinedList"
            CacheItem.RootDisplayName = "BrokingStock_CombinedList"

            Dim webUserName As String = Nothing

            ' Recorded before any cache work, so hits count as activity as well as misses.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Takes each queued entry from the head once and queues it again only if it is
                ' still valid, so just the expired entries are dropped and the order is kept.
                Dim queuedCount As Integer = CacheItemList.Count
                ' The count is read once because kept items are re-added at the tail, so looping
                ' until the queue is empty would revisit them without end. Exit For covers another
                ' thread having emptied the queue in the meantime.
                For i As Integer = 1 To queuedCount
                    Dim queuedItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(queuedItem) Then Exit For
                    If queuedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(queuedItem)
                Next

                ' The entry that expires last is tried first, so it wins when several entries
                ' could serve the request.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' A truncated entry lacks the rows past MaxRows, so filtering it further could
                    ' miss rows. It is used only for the very same five filters.
                    If item.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                           GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
                           GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                           GeneralHelpers.ExactMatch(item.Vintage, Vintage) AndAlso
                           GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) Then
                            ' the IsMaxRows reduced item matches the exact requirement - note: if the request is for all rows (id = nothing) it wouldn't satisfy this condition(as each cache item has at least one field filtered). However, if that is so, then it would also not be in the "IsMaxRows" state, so it would get past this check anyway (catching it further down)
                            CacheItem = item
                            Exit For
                        End If

                    Else 'the item is not IsmaxRows so check if it is a suitable match (is not the case it is skipped as it is not appropriate) - if all checks pass then it is the one we use

                        ' An unset field on the cached item means it holds rows for every value of
                        ' that field, which ApplyLinq can narrow later. Example: the cached item
                        ' has ClientID 5 with the rest unset, and the request asks for ClientID 5
                        ' and ProductID 7. With FilterRegionID matching, all checks pass and
                        ' ApplyLinq keeps the ProductID 7 rows.
                        If item.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        If item.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For
                        If item.ProductID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then Continue For
                        If item.Vintage.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.Vintage, Vintage) Then Continue For

                        ' FilterRegionID is checked even when the cached item has none, because
                        ' ApplyLinq does not filter on it.
                        If Not GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) Then Continue For

                        CacheItem = item
                        Exit For

                    End If

                Next

                ' True on a miss, since entries are queued only after their MasterData is set.
                If CacheItem.MasterData Is Nothing Then 'need to fetch the data from the DB

                    ' Tick count of the creation time; this is the ID that CacheExists looks up.
                    CacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row limit all come from per-procedure settings
                    ' in RENNONOR.DataLayer.
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBrokingStock_CombinedList)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBrokingStock_CombinedList)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBrokingStock_CombinedList)
                    Dim connection As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim table As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only on a miss, but the outer Finally hides it on
                        ' every call.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so that it is recorded through
                        ' the general Catch below.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                        cmd = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = CacheItem.QueryTimeout,
                        .CommandText = CacheItem.ProcName
                    }

                        ' SQLParameters builds new SqlParameter objects on each read. That matters
                        ' because a SqlParameter cannot belong to two commands' parameter
                        ' collections.
                        cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' during Fill, and EndLoadData turns them back on.
                        table.BeginLoadData()

                        adapter.Fill(table)

                        table.EndLoadData()

                        ' MaxRows logic
                        If table.Rows.Count > CacheItem.MaxRows Then
                            ' Example: with MaxRows 500 and 800 rows returned, IsMaxRows becomes
                            ' True and only the first 500 rows, in the procedure's order, are kept
                            ' and cached.
                            CacheItem.IsMaxRows = True

                            'only copy the table as many rows as we want to retain
                            table = (From row In table Take CacheItem.MaxRows).CopyToDataTable
                        End If

                        CacheItem.MasterData = table

                        ' Queued before Finalise runs; an exception thrown before this point
                        ' leaves the cache untouched.
                        CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' A SqlException goes in Finalise's fifth argument and any other exception
                        ' in the fourth.
                        CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed fetch returns the request item unfiltered and without calling
                    ' HandleDALIsMaxRows.
                    If Not CacheItem.Success Then Return CacheItem

                End If

                ' The handler receives the shared cached item, not the filtered copy.
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

                ' Apply LINQ onto cached source data (if LINQ parameters need to be applied)
                Return CacheItem.ApplyLinq(ClientID, LocationID, ProductID, Vintage)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Cache entry and request for this list in one type: the five filter values, the procedure
    ''' parameters built from them, and ApplyLinq, which makes a filtered copy.
    ''' </summary>
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public Property ClientID As Integer?
        Public Property LocationID As Integer?
        Public Property ProductID As Integer?
        Public Property Vintage As Integer?
        Public Property FilterRegionID As Integer?

        ''' <summary>
        ''' Built anew on each read, with five Int input parameters in this order; a field that is
        ''' Nothing is passed to ParameterHelper.CreateParameter as Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Vintage))
                parameters.Add(ParameterHelper.CreateParameter("FilterRegionID", SqlDbType.Int, ParameterDirection.Input, FilterRegionID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same five parameters as SQLParameters, so it is never empty and ApplyLinq
        ''' takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?, Vintage As Integer?, FilterRegionID As Integer?)
            Me.ClientID = ClientID
            Me.LocationID = LocationID
            Me.ProductID = ProductID
            Me.Vintage = Vintage
            Me.FilterRegionID = FilterRegionID
        End Sub

        ''' <summary>
        ''' Returns a new CacheItem whose four filter fields come from the arguments. Its
        ''' FilterRegionID, ID, expiry, names and IsMaxRows come from this item, and it holds only
        ''' the matching rows. This item's MasterData is not modified, because each branch gives the
        ''' copy a new DataTable.
        ''' </summary>
        Public Function ApplyLinq(ClientID As Integer?, LocationID As Integer?, ProductID As Integer?, Vintage As Integer?) As CacheItem

            Dim CacheItem As New CacheItem(Me.ClientID, Me.LocationID, Me.ProductID, Me.Vintage, Me.FilterRegionID)

            CacheItem.ClientID = ClientID
            CacheItem.LocationID = LocationID
            CacheItem.ProductID = ProductID
            CacheItem.Vintage = Vintage

            CacheItem.CacheItemID = Me.CacheItemID
            CacheItem.CacheExpiryMins = Me.CacheExpiryMins
            CacheItem.ExpiryDateTime = Me.ExpiryDateTime
            CacheItem.ProcName = Me.ProcName
            CacheItem.RootName = Me.RootName
            CacheItem.RootDisplayName = Me.RootDisplayName
            CacheItem.IsMaxRows = Me.IsMaxRows

            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

                Dim query As IEnumerable(Of DataRow)

                Try

                    ' A Nothing argument keeps every row for that column. Example: ClientID 5 with
                    ' the rest Nothing keeps just the rows whose CLIENTID is 5.
                    query = From row In MasterData.AsEnumerable()
                            Where If(CacheItem.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = CacheItem.ClientID) And
                                  If(CacheItem.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = CacheItem.LocationID) And
                                  If(CacheItem.ProductID Is Nothing, True, row.Field(Of Integer?)(Fields.PRODUCTID) = CacheItem.ProductID) And
                                  If(CacheItem.Vintage Is Nothing, True, row.Field(Of Integer?)(Fields.VINTAGE) = CacheItem.Vintage)
                            Select row
                    ' ToList runs the query inside the Try, so errors raised while reading the
                    ' columns are wrapped here rather than later.
                    query = query.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for BrokingStock_CombinedList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, hence the separate empty branch.
                If Not query Is Nothing AndAlso query.Count > 0 Then
                    CacheItem.MasterData = query.CopyToDataTable()
                Else ' Return an empty new (cloned) table of MasterData
                    ' Clone copies the columns without rows, so callers still get the full schema
                    ' when nothing matches.
                    CacheItem.MasterData = MasterData.Clone()
                End If
            Else ' No linq parameters so make a copy of the original
                CacheItem.MasterData = MasterData.Copy()
            End If

            Return CacheItem

        End Function

    End Class

End Namespace
