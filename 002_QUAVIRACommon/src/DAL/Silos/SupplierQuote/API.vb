Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierQuote
    ''' <summary>
    ''' Data access for supplier quotes. Each instance keeps its own cache of query results, and
    ''' entries are dropped once their ExpiryDateTime has passed.
    ''' </summary>
    Public Class API

#Region "Private Fields"
        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Properties"
        ''' <summary>
        ''' BlockingCollection gives thread-safe Add and TryTake, so concurrent Get calls can add
        ''' and expire items.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SupplierQuote"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True. Ids come from DateTime.Now.Ticks when an item is created.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Returns a CacheItem that ApplyLinq has filtered to the given parameters. A Nothing
        ''' parameter, or IsActive False, puts no restriction on that column. A cached set is reused
        ''' when one fits; otherwise the procedure is run and its result is cached. On a database
        ''' error the unsuccessful item is returned, and no exception is raised.
        ''' </summary>
        Public Function [Get](Optional ByVal CurrencyID As Integer? = Nothing, Optional ByVal IsActive As Boolean = False, Optional ByVal StockTypeID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing, Optional ByVal SupplierQuoteID As Integer? = Nothing) As CacheItem

            'Instantiate a new CacheItem
            Dim CacheItem As New CacheItem(CurrencyID, IsActive, StockTypeID, SupplierID, SupplierQuoteID)

            'Set the procedure name, root name and root display name
            CacheItem.ProcName = "usp_GetSupplierQuote"
            CacheItem.RootName = "SupplierQuote"
            CacheItem.RootDisplayName = "SupplierQuote"

            'Initialise an empty error message (this variable will be set with a DB related error message)
            Dim webUserName As String = Nothing

            'Update the last activity date/time
            RENNONOR.LastActivityDateTime = DateTime.Now
            ' This outer Finally always signals the end of the operation, including on a cache hit
            ' where the start was never signalled. The host ignores an end that had no start.
            Try

                'Expire any expired cache items (while more than one thread could attempt to remove/expire a cache item (and
                'therefore use TryTake during the item removal), the TryTake method is guaranteed to be threadsafe)
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Iterate through the cache items (starting with the latest expired - if any)
                For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    'Does this cache item contain a max rows result set?
                    If ci.IsMaxRows Then

                        'Does the cached result match the given parameters exactly?
                        If ci.CurrencyID.ExactMatch(CurrencyID) AndAlso ci.IsActive.ExactMatch(IsActive) AndAlso ci.StockTypeID.ExactMatch(StockTypeID) AndAlso ci.SupplierID.ExactMatch(SupplierID) AndAlso ci.SupplierQuoteID.ExactMatch(SupplierQuoteID) Then

                            'Yes - set the Cache item (this will then be returned to the caller) and exit loop
                            CacheItem = ci
                            ' A capped set is reused only on an exact match of all five
                            ' parameters. Narrowing a truncated set could leave out rows that the
                            ' database holds for the narrower query.
                            Exit For
                        End If
                    Else

                        'Given that there is no max rows cache result matching the given parameters, can we use this
                        'result set should it match the given parameters?
                        '
                        'Any parameters might differ in that if the given parameters are more strict, we can use this result
                        'set if it matches those given parameters exactly or is less strict. For example, a user property might
                        'often want to return a collection of all bathroom assets regardless of status, but in other scenarios
                        'might want to obtain all active asset for a particular type of bathroom. If we had already gotten
                        'all bathroom assets (regardless of status), we could use that results to obtain only those marked
                        'as active of the required type (this sub result set should then be cached separately.
                        '
                        'The same does not hold true when the cache item parameter is more strict than the one given as there
                        'might be certain records that do not match the given criteria but would match the more strict
                        'parameter. In this case we cannot use the cached result set.

                        'Does this result set match the given Currency ID (the cached ID must be null for a match, or the
                        'cached ID must match the given ID) 
                        If ci.CurrencyID.HasValue AndAlso Not ci.CurrencyID.ExactMatch(CurrencyID) Then Continue For

                        'Does this result set match the given Is Active indicator (the cached Boolean must be false for a match,
                        'or the cached Boolean must match the given Boolean)
                        If ci.IsActive AndAlso ci.IsActive <> IsActive Then Continue For

                        'Does this result set match the given Stock Type ID (the cached ID must be null for a match, or the
                        'cached ID must match the given ID) 
                        If ci.StockTypeID.HasValue AndAlso Not ci.StockTypeID.ExactMatch(StockTypeID) Then Continue For

                        'Does this result set match the given Supplier ID (the cached ID must be null for a match, or the
                        'cached ID must match the given ID) 
                        If ci.SupplierID.HasValue AndAlso Not ci.SupplierID.ExactMatch(SupplierID) Then Continue For

                        'Does this result set match the given Supplier Quote ID (the cached ID must be null for a match, or the
                        'cached ID must match the given ID) 
                        If ci.SupplierQuoteID.HasValue AndAlso Not ci.SupplierQuoteID.ExactMatch(SupplierQuoteID) Then Continue For

                        'Yes - set the Cache item (this will then be returned to the caller) and exit loop
                        CacheItem = ci
                        ' Reaching here means every cached parameter is either unset or equal to
                        ' the requested one, so this set is equal or broader. For example, a set
                        ' cached with SupplierID Nothing and IsActive False can serve SupplierID 5
                        ' with IsActive True, because ApplyLinq then narrows the rows.
                        Exit For
                    End If
                Next

                'Is there a cached result to use?
                If CacheItem.MasterData Is Nothing Then

                    'No - initialise a unique cache id (used for locking)
                    CacheItem.CacheItemID = DateTime.Now.Ticks

                    'Get the query timeout value for this proc from the DataLayer config
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierQuote)

                    'Get the default cache expiry time (in minutes) for this proc from the DataLayer config
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierQuote)

                    'Get the maximum number of rows that this proc can return should the caller not specify a max number of rows 
                    'to return (to be used to prevent excessive database reads)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierQuote)

                    'Create a new connection
                    Dim Conn As New Connection

                    'Create a SqlCommand object
                    Dim Cmd As SqlCommand

                    'Create a SqlDataAdapter object
                    Dim adapter As New SqlDataAdapter

                    'Create a DataTable to hold the returned reult set
                    Dim DT As DataTable = New DataTable

                    'Record the start time
                    Dim StartTimeTicks As Long = DateTime.Now.Ticks

                    'Set the parameters to use in the cache stamp that will be displayed on page
                    CacheItem.Parameters = CacheItem.SQLParameters

                    ' The item is added to the cache only after the fill succeeds. A failed query
                    ' is finalised with the error and returned without being cached, so the next
                    ' identical call queries the database again.
                    Try

                        'Signal the start of a database operation (the host should use this event to invoke a Wait cursor)
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open the connection
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                        'Create a new SQLCommand object, passing in the Connection and specifying the query type (Stored Proc).
                        Cmd = New SqlCommand With {.Connection = Conn.Conn,
                                                     .CommandType = CommandType.StoredProcedure,
                                                     .CommandTimeout = CacheItem.QueryTimeout,
                                                     .CommandText = CacheItem.ProcName}

                        'Add the parameters into the SqlCommand object
                        Cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray())

                        'Add the SqlCommand to the SqlAdapter - this helps speed any subsequent selects against the DataTable.
                        'Then fill the DataTable with the results from the table - without scanning for schema.
                        adapter.SelectCommand = Cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while the rows load. EndLoadData turns them back on and can throw, which
                        ' the general Exception catch below handles.
                        DT.BeginLoadData()
                        adapter.Fill(DT)
                        DT.EndLoadData()
                        ' When MaxRows is Nothing, the nullable comparison below yields Nothing,
                        ' which VB treats as False, so no cap applies. With MaxRows 500 and 620
                        ' rows fetched, the first 500 are kept and IsMaxRows is set. The procedure
                        ' still returns every row; the cap is applied only here.
                        Dim NoOfRowsFetched As Integer = DT.Rows.Count

                        'Were the number of rows read greater than the maximum allowed?
                        If NoOfRowsFetched > CacheItem.MaxRows Then

                            'Yes - cache the fact that this result set returned a max rows fetch (if this cache item matches
                            'another query, we don't want to return this result set from cache as we could then return 'less' rows
                            'than might be contained in the database table) 
                            CacheItem.IsMaxRows = True

                            'Only keep the first rows up to the Max Rows setting
                            DT = If(CacheItem.MaxRows.Value > 0, DT.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable, DT.Clone())
                        End If

                        'Set the current result set into the cache item
                        CacheItem.MasterData = DT

                        'Add the CacheItem to the CacheItemList
                        CacheItemList.Add(CacheItem)

                        'Finalise this cache
                        CacheItem.Finalise(webUserName,
                                           StartTimeTicks)
                    Catch ex As SqlException
                        ' SqlException must be caught before Exception because it derives from it.
                        ' It is passed in a different Finalise argument position than a general
                        ' exception, so the two are reported separately.
                        CacheItem.Finalise(webUserName,
                                           StartTimeTicks,
                                           , ,
                                           ex)
                    Catch ex As Exception
                        CacheItem.Finalise(webUserName,
                                           StartTimeTicks,
                                           , ex)
                    Finally

                        'Close the connection if there is one
                        If Conn IsNot Nothing Then Conn.CloseConn()

                        'Dispose of the objects
                        Conn.Dispose()
                        adapter.Dispose()
                    End Try

                    'Was there an error?
                    If Not CacheItem.Success Then

                        'Yes - return with the (unsuccessful) CacheItem
                        Return CacheItem
                    End If
                End If

                'Did the DB query return the max possible rows? If so, raise the
                'event to the hoster
                If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

                'Get the relevant result set and return to caller
                Return CacheItem.ApplyLinq(CurrencyID, IsActive, StockTypeID, SupplierID, SupplierQuoteID)
            Finally

                'Signal the end of a database operation - just in case we errored in the cache item creation/setting the result (The 
                'Host will only respond to prior start of operation/end of operations calls)
                RENNONOR.HideDALHourGlass?.Invoke() 'just in case
            End Try
        End Function

        ''' <summary>
        ''' Saves one quote and returns a ProcResult with ReturnValue set to the ID read back from
        ''' SupplierQuoteID. Errors from opening the connection or running the command are recorded
        ''' in the result by Finalise rather than thrown.
        ''' </summary>
        Public Function Save(ByVal IsActive As Boolean, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?, ByVal SupplierQuoteID As Integer?, ByVal SupplierQuoteName As String) As ProcResult

            'Initialise the parameters for this proc
            Dim Parameters As New List(Of SqlParameter)

            'Initialise an empty error message (this variable will be set with a DB related error message)
            Dim webUserName As String = Nothing

            'Update the last activity date/time
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'Set the parameters for the proc which we are calling...
                Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                Parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
                Parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                ' The ID is sent as InputOutput so the procedure can hand back the quote's ID. A
                ' DBNull coming back is treated as a failed save.
                Parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierQuoteID))
                Parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteName", SqlDbType.VarChar, ParameterDirection.Input, SupplierQuoteName))

                'Create new ProcResult
                Dim result As ProcResult = New ProcResult With {
                    .ProcName = "usp_SaveSupplierQuote",
                    .RootName = "SupplierQuote",
                    .Parameters = Parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                'Signal the start of a database operation (the host should use this event to invoke a Wait cursor)
                RENNONOR.ShowDALHourGlass?.Invoke()
                ' The connection is created outside the inner Try so that its Finally block can
                ' close and dispose it on every path.
                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim StartTimeTicks As Long = DateTime.Now.Ticks
                Try

                    'Open the connection
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    'Create a new SQLCommand object, passing in the Connection and specifying the query type (Stored Proc).
                    Cmd = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierQuote),
                        .CommandText = result.ProcName
                    }

                    'Add the parameters into the SqlCommand object
                    Cmd.Parameters.AddRange(Parameters.ToArray())

                    'Execute the command
                    Cmd.ExecuteNonQuery()

                    'Check it was saved, if not throw an error
                    If Cmd.Parameters("@SupplierQuoteID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SupplierQuoteID")

                    'Set back the id in the returned ProcResult
                    result.ReturnValue = DirectCast(Cmd.Parameters("@SupplierQuoteID").Value, Integer?)

                    'Finalise this result
                    result.Finalise(webUserName,
                            startTimer:=StartTimeTicks)

                Catch ex As SqlException
                    ' A SqlException goes into its own Finalise argument position, apart from a
                    ' general exception.
                    result.Finalise(webUserName,
                            StartTimeTicks,
                            , ,
                            ex)
                Catch ex As Exception
                    result.Finalise(webUserName,
                            StartTimeTicks,
                            , ex)
                Finally
                    ' This runs whether the save succeeded or failed, so a failed save also clears
                    ' the related cached reads.
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Close the connection if there is one
                    If Conn IsNot Nothing Then Conn.CloseConn()

                    'Dispose of the connection
                    Conn.Dispose()
                End Try

                ' Exceptions from the database call have already been absorbed into result, so
                ' callers must read the outcome from it rather than catch.
                Return result

            Finally

                'Signal the end of a database operation - just in case we errored (The 
                'Host will only respond to prior start of operation/end of operations calls)
                RENNONOR.HideDALHourGlass?.Invoke() 'just in case
            End Try
        End Function

        ''' <summary>
        ''' Deletes by SupplierQuoteID. Success only means that no exception was raised, because the
        ''' number of affected rows is not checked.
        ''' </summary>
        Public Function Delete(ByVal SupplierQuoteID As Integer?) As ProcResult

            'Initialise the parameters for this proc
            Dim Parameters As New List(Of SqlParameter)

            'Initialise an empty error message (this variable will be set with a DB related error message)
            Dim webUserName As String = Nothing

            'Update the last activity date/time
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'Set the parameters for the proc which we are calling...
                Parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))

                'Create new ProcResult without a CacheItem
                Dim result As ProcResult = New ProcResult With {
                    .ProcName = "usp_DeleteSupplierQuote",
                    .RootName = "SupplierQuote",
                    .Parameters = Parameters,
                    .ProcType = Enums.ProcType.DELETE
                }

                'Signal the start of a database operation (the host should use this event to invoke a Wait cursor)
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The connection is created outside the inner Try so that its Finally block can
                ' close and dispose it on every path.
                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim StartTimeTicks As Long = DateTime.Now.Ticks

                Try

                    'Open the connection
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    'Create a new SQLCommand object, passing in the Connection and specifying the query type (Stored Proc).
                    Cmd = New SqlCommand With {.Connection = Conn.Conn,
                                                    .CommandType = CommandType.StoredProcedure,
                                                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierQuote),
                                                    .CommandText = result.ProcName}
                    'Add the parameters into the SqlCommand object
                    Cmd.Parameters.AddRange(Parameters.ToArray())

                    'Execute the command
                    Cmd.ExecuteNonQuery()

                    'Finalise this result
                    result.Finalise(webUserName,
                                startTimer:=StartTimeTicks)

                Catch ex As SqlException
                    ' A SqlException goes into its own Finalise argument position, apart from a
                    ' general exception.
                    result.Finalise(webUserName,
                                StartTimeTicks,
                                , ,
                                ex)
                Catch ex As Exception
                    result.Finalise(webUserName,
                                StartTimeTicks,
                                , ex)
                Finally
                    ' This runs whether the delete succeeded or failed, so a failed delete also
                    ' clears the related cached reads.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    'Close the connection if there is one
                    If Conn IsNot Nothing Then Conn.CloseConn()

                    'Dispose of the connection
                    Conn.Dispose()
                End Try

                ' Exceptions from the database call have already been absorbed into result, so
                ' callers must read the outcome from it rather than catch.
                Return result

            Finally

                'Signal the end of a database operation - just in case we errored (The 
                'Host will only respond to prior start of operation/end of operations calls)
                RENNONOR.HideDALHourGlass?.Invoke() 'just in case
            End Try
        End Function
#End Region

    End Class
End Namespace
