' Serves client search results from the database through an in-memory cache of result tables. Get
' first purges expired entries from the shared CacheItemList. It then looks for a cached table
' that can answer the request, and only when none fits does it run the stored procedure, cap the
' row count and add the new entry to the list. Every answer, cached or fresh, passes through
' CacheItem.ApplyLinq, which hands the caller a filtered copy rather than the cached table itself.
Imports System.Collections.Concurrent
Imports System.Linq
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Client_Search

    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every call to Get on this instance. In this class entries are added only after
        ''' a completed fill and removed only by the expiry purge at the start of Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of Client_Search.CacheItem)
        Friend Property CacheName As String = "Client_Search"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Default property, so api(id) reports whether any cached entry has that CacheItemID,
        ''' which Get sets from the clock ticks at fill time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property


        ''' <summary>
        ''' Nothing or False for a filter means that filter does not restrict rows. If the database
        ''' fill fails, the unfiltered request item is returned as Finalise left it.
        ''' </summary>
        Public Function [Get](
            Optional DBSearchText As String = Nothing,
            Optional ClientID As System.Nullable(Of Int32) = Nothing,
            Optional ClientTypeID As System.Nullable(Of Int32) = Nothing,
            Optional IsActive As Boolean = False,
            Optional IsNotAnonymous As Boolean = False,
            Optional IsNotWWAgency As Boolean = False,
            Optional IsWWAgency As Boolean = False,
            Optional ParentClientTypeID As System.Nullable(Of Int32) = Nothing) As Client_Search.CacheItem

            ' Starts as the request item and is swapped for a cached entry if one fits; it is
            ' filled from the database only while its MasterData is still Nothing.
            Dim cacheItem As New Client_Search.CacheItem(DBSearchText, ClientID, ClientTypeID, IsActive, IsNotAnonymous, IsNotWWAgency, IsWWAgency, ParentClientTypeID)
            With cacheItem
                .ProcName = "usp_GetClient_Search"
                .RootName = "Client_Search"
                .RootDisplayName = "Client_Search"
            End With

            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                'Remove any cacheItems that have expired.
                Dim heldItem As Client_Search.CacheItem = Nothing
                ' The default store behind BlockingCollection is a FIFO queue, so taking Count
                ' items and re-adding the live ones visits each entry once. Entries whose
                ' ExpiryDateTime has passed are simply not put back. Example: three entries with
                ' one expired gives three takes and two adds.
                For remaining As Integer = CacheItemList.Count To 1 Step -1
                    If CacheItemList.TryTake(heldItem) AndAlso heldItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(heldItem)
                Next


                'try to pull from cache.
                For Each matchItem In (From item In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                                       )


                    ' Candidates are tried latest expiry first, and the first fit wins. A
                    ' truncated entry (IsMaxRows) lacks the rows beyond MaxRows, so filtering it
                    ' for different parameters could miss rows. It is therefore reused only when
                    ' all eight parameters match exactly.
                    If matchItem.IsMaxRows Then

                        'Look for an exact match on the sql parameters.
                        If GeneralHelpers.ExactMatch(matchItem.DBSearchText, DBSearchText) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.ClientID, ClientID) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.ClientTypeID, ClientTypeID) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.IsActive, IsActive) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.IsNotAnonymous, IsNotAnonymous) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.IsNotWWAgency, IsNotWWAgency) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.IsWWAgency, IsWWAgency) AndAlso
                            GeneralHelpers.ExactMatch(matchItem.ParentClientTypeID, ParentClientTypeID) AndAlso
                            True = True Then
                            'Found a match.
                            cacheItem = matchItem
                            Exit For
                        End If

                    Else

                        ' An untruncated entry holds the full result for its own search text and
                        ' filters, so it fits any request with the same search text whose filters
                        ' are at least as narrow. Each filter the entry set must equal the
                        ' request's, while filters it left Nothing or False are applied later by
                        ' ApplyLinq. Example: an entry cached with ClientTypeID Nothing serves a
                        ' request for ClientTypeID 3.
                        If matchItem.DBSearchText <> DBSearchText Then
                            Continue For
                        End If
                        If matchItem.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(matchItem.ClientID, ClientID) Then
                            Continue For
                        End If
                        If matchItem.ClientTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(matchItem.ClientTypeID, ClientTypeID) Then
                            Continue For
                        End If
                        ' For flags only True on the entry constrains; an entry with IsActive
                        ' False holds both active and inactive rows, so it fits either request
                        ' value.
                        If matchItem.IsActive AndAlso matchItem.IsActive <> IsActive Then
                            Continue For
                        End If
                        If matchItem.IsNotAnonymous AndAlso matchItem.IsNotAnonymous <> IsNotAnonymous Then
                            Continue For
                        End If
                        If matchItem.IsNotWWAgency AndAlso matchItem.IsNotWWAgency <> IsNotWWAgency Then
                            Continue For
                        End If
                        If matchItem.IsWWAgency AndAlso matchItem.IsWWAgency <> IsWWAgency Then
                            Continue For
                        End If
                        If matchItem.ParentClientTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(matchItem.ParentClientTypeID, ParentClientTypeID) Then
                            Continue For
                        End If
                        'We found a match so exit loop.
                        cacheItem = matchItem
                        Exit For

                    End If

                Next


                'Get data from db if cache is empty, ie MasterData has not been assigned.
                If cacheItem.MasterData Is Nothing Then
                    ' Reaching here means no cached entry fitted. The tick count becomes the
                    ' entry's CacheItemID, which CacheExists looks up.
                    cacheItem.CacheItemID = Date.Now.Ticks

                    'Set limits.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_Search)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_Search)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_Search)

                    Dim conn = New DAL.Framework.Connection
                    With conn
                        Dim cmd As SqlClient.SqlCommand
                        Dim adapter = New SqlClient.SqlDataAdapter
                        Dim dtResults = New DataTable

                        Dim startTicks As Long = Date.Now.Ticks
                        ' SQLParameters builds a new list on each read, so the list stored in
                        ' Parameters and the one added to the command below are separate lists.
                        cacheItem.Parameters = cacheItem.SQLParameters

                        Try

                            RENNONOR.ShowDALHourGlass?.Invoke()

                            ' A failed open becomes an exception carrying ConnectionError and is
                            ' handled by the general Catch below.
                            If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(.ConnectionError)

                            cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }

                            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

                            adapter.SelectCommand = cmd

                            dtResults.BeginLoadData()
                            adapter.Fill(dtResults)
                            dtResults.EndLoadData()

                            Dim returnedRowCount As Int32 = dtResults.Rows.Count
                            ' Example: MaxRows 500 with 750 rows returned sets IsMaxRows and keeps
                            ' the first 500. With MaxRows 0, any returned row trips the cap, and
                            ' the table becomes an empty Clone with the same columns, because
                            ' CopyToDataTable throws on an empty sequence. MaxRows Nothing applies
                            ' no cap.
                            If cacheItem.MaxRows IsNot Nothing AndAlso returnedRowCount > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                dtResults = If(cacheItem.MaxRows.Value > 0, dtResults.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable(), dtResults.Clone())
                            End If

                            cacheItem.MasterData = dtResults
                            ' An exception before this line keeps the item out of CacheItemList,
                            ' so failed fills are not cached.
                            CacheItemList.Add(cacheItem)

                            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                        Finally
                            If conn IsNot Nothing Then .CloseConn()
                            .Dispose()
                            adapter.Dispose()
                        End Try

                        ' A failed item leaves unfiltered; the outer Finally still hides the
                        ' hourglass.
                        If cacheItem.Success = False Then Return cacheItem

                    End With
                End If

                ' Raised for fresh and cached truncated results alike.
                If cacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Filters by the caller's parameters, not the matched entry's, so a broader cached
                ' entry yields only the requested rows. Search text is not filtered here because
                ' matching already required it to be equal.
                Return cacheItem.ApplyLinq(ClientID, ClientTypeID, IsActive, IsNotAnonymous, IsNotWWAgency, IsWWAgency, ParentClientTypeID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class


    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' One cached or returned search result: the eight request values, which also feed the stored
    ''' procedure, plus the result table and metadata inherited from the framework CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property DBSearchText As String
        Public Property ClientID As System.Nullable(Of Int32)
        Public Property ClientTypeID As System.Nullable(Of Int32)
        Public Property IsActive As Boolean
        Public Property IsNotAnonymous As Boolean
        Public Property IsNotWWAgency As Boolean
        Public Property IsWWAgency As Boolean
        Public Property ParentClientTypeID As System.Nullable(Of Int32)

        ''' <summary>
        ''' Builds a fresh list of eight input parameters on each read, named after the properties
        ''' and typed VarChar, Int or Bit.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAnonymous", SqlDbType.Bit, ParameterDirection.Input, IsNotAnonymous))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsNotWWAgency))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ParentClientTypeID", SqlDbType.Int, ParameterDirection.Input, ParentClientTypeID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property


        Public Sub New()


        End Sub

        Public Sub New(DBSearchText As String,
                       ClientID As System.Nullable(Of Int32),
                       ClientTypeID As System.Nullable(Of Int32),
                       IsActive As Boolean,
                       IsNotAnonymous As Boolean,
                       IsNotWWAgency As Boolean,
                       IsWWAgency As Boolean,
                       ParentClientTypeID As System.Nullable(Of Int32))

            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.ClientTypeID = ClientTypeID
            Me.IsActive = IsActive
            Me.IsNotAnonymous = IsNotAnonymous
            Me.IsNotWWAgency = IsNotWWAgency
            Me.IsWWAgency = IsWWAgency
            Me.ParentClientTypeID = ParentClientTypeID

        End Sub


        ''' <summary>
        ''' Returns a new item whose MasterData is a copy of this item's rows narrowed to the given
        ''' filters, leaving this item and its cached table unchanged. The copy keeps this item's
        ''' CacheItemID, expiry, procedure and root names, and IsMaxRows.
        ''' </summary>
        Public Function ApplyLinq(
            ClientID As System.Nullable(Of Int32),
            ClientTypeID As System.Nullable(Of Int32),
            IsActive As Boolean,
            IsNotAnonymous As Boolean,
            IsNotWWAgency As Boolean,
            IsWWAgency As Boolean,
            ParentClientTypeID As System.Nullable(Of Int32)) As CacheItem


            ' The initializer overwrites the constructor's filter values, so filters come from the
            ' method's parameters while search text and metadata come from this item.
            Dim newCacheItem As New CacheItem(DBSearchText, Me.ClientID, Me.ClientTypeID, Me.IsActive, Me.IsNotAnonymous, Me.IsNotWWAgency, Me.IsWWAgency, Me.ParentClientTypeID) With {
                .ClientID = ClientID,
                .ClientTypeID = ClientTypeID,
                .IsActive = IsActive,
                .IsNotAnonymous = IsNotAnonymous,
                .IsNotWWAgency = IsNotWWAgency,
                .IsWWAgency = IsWWAgency,
                .ParentClientTypeID = ParentClientTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                'Pull matching rows from cache.
                Dim linqedResults As IEnumerable(Of DataRow)
                Try
                    ' Each clause passes every row when its filter is Nothing or False; otherwise
                    ' the row's column must equal the value, or be True for a flag. Example:
                    ' ClientTypeID 3 with IsActive True keeps only rows with CLIENTTYPEID 3 and
                    ' ISACTIVE True.
                    linqedResults = (From row In MasterData
                                     Where (newCacheItem.ClientID Is Nothing OrElse newCacheItem.ClientID IsNot Nothing AndAlso row.Field(Of System.Nullable(Of Int32))(Fields.CLIENTID) = newCacheItem.ClientID) _
                        AndAlso (newCacheItem.ClientTypeID Is Nothing OrElse newCacheItem.ClientTypeID IsNot Nothing AndAlso row.Field(Of System.Nullable(Of Int32))(Fields.CLIENTTYPEID) = newCacheItem.ClientTypeID) _
                        AndAlso (Not newCacheItem.IsActive OrElse newCacheItem.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True) _
                        AndAlso (Not newCacheItem.IsNotAnonymous OrElse newCacheItem.IsNotAnonymous = True AndAlso row.Field(Of Boolean)(Fields.ISNOTANONYMOUS) = True) _
                        AndAlso (Not newCacheItem.IsNotWWAgency OrElse newCacheItem.IsNotWWAgency = True AndAlso row.Field(Of Boolean)(Fields.ISNOTWWAGENCY) = True) _
                        AndAlso (Not newCacheItem.IsWWAgency OrElse newCacheItem.IsWWAgency = True AndAlso row.Field(Of Boolean)(Fields.ISWWAGENCY) = True) _
                        AndAlso (newCacheItem.ParentClientTypeID Is Nothing OrElse newCacheItem.ParentClientTypeID IsNot Nothing AndAlso row.Field(Of System.Nullable(Of Int32))(Fields.PARENTCLIENTTYPEID) = newCacheItem.ParentClientTypeID) _
                        Select row)
                    ' ToList forces the query to run inside the Try, so a missing column or wrong
                    ' field type surfaces here and is wrapped with the silo name.
                    linqedResults = linqedResults.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Client_Search", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, the result
                ' is an empty Clone that keeps the columns.
                If linqedResults IsNot Nothing AndAlso linqedResults.Count > 0 Then
                    newCacheItem.MasterData = linqedResults.CopyToDataTable
                Else
                    newCacheItem.MasterData = MasterData.Clone
                End If
            Else
                newCacheItem.MasterData = MasterData.Copy
            End If
            Return newCacheItem
        End Function

    End Class

End Namespace
