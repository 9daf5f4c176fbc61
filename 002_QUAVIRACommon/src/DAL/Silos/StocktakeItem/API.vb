' Reads stocktake items through a stored procedure, keeping loaded results in an in-memory cache,
' and saves them through another stored procedure. Get first drops expired cache entries, then
' looks for a cached item whose StocktakeItemID matches exactly. On a miss it fills a DataTable
' from SQL Server, caps it at MaxRows, adds it to the cache and finalises it. Save sends five
' parameters and reads back the StockTakeItemID output. Whether that save succeeds or fails, it
' clears the stocktake-related caches reached through the shared DataLayer. CacheItem carries the
' search key and builds the SQL parameters.
Namespace DAL.Silos.StocktakeItem

    Public Class API

        ' Get this from QUAVIRA.Common.Helpers.RENNONOR.AppDBCredentials
        ' We can then define different credentials for read only access where SPs with no data change methods exist
        ' Importantly we can also provide different credentials for Admin Portal SP access
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' BlockingCollection lets threads add and take items concurrently. Get rebuilds it by
        ''' taking and re-adding items, so insertion order is not preserved.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        ' This name is used to:
        ' (a) identify this specific cache from others in the DAL Monitor
        ' (b) Flush related caches when this specific cache is refreshed
        Friend Property CacheName As String = "StocktakeItem"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Stored once and used to open a new connection on every database call in Get and Save.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns either a cached item or a freshly loaded one. On a database failure the returned
        ''' item has Success False and is not cached.
        ''' </summary>
        Public Function [Get](Optional ByVal StocktakeItemID As Integer? = Nothing) As DAL.Silos.StocktakeItem.CacheItem

            ' This new item has no MasterData yet, and that Nothing is what marks a cache miss at
            ' the check below.
            Dim iItemResult As New DAL.Silos.StocktakeItem.CacheItem(StocktakeItemID)
            ' Populate specifics of the procResult object
            iItemResult.ProcName = "usp_GetStocktakeItem"
            iItemResult.RootName = "StocktakeItem"
            iItemResult.RootDisplayName = "StocktakeItem"

            ' Flag this for the logging object
            Dim webUserName As String = Nothing

            ' Activity time is recorded before any cache or database work, so a pure cache hit
            ' also counts as activity.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Expire dead items from the cache....
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs as many times as there were items at the start, taking one
                    ' item per pass and re-adding it only if it has not expired. With three items,
                    ' one of them expired, two remain afterwards. A failed TryTake skips the Add
                    ' because AndAlso short-circuits.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Check for an exact match 
                For Each kvPair In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' Both branches apply the same ExactMatch test, so IsMaxRows does not change
                    ' matching. The descending ExpiryDateTime order means the matching item that
                    ' expires last wins.
                    If kvPair.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(kvPair.StocktakeItemID, StocktakeItemID) Then
                            ' The cached object itself is returned rather than a copy. Its
                            ' MasterData is already set, so the database branch is skipped.
                            iItemResult = kvPair
                            Exit For
                        End If
                    Else
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(kvPair.StocktakeItemID, StocktakeItemID) Then
                            iItemResult = kvPair
                            Exit For
                        End If
                    End If
                Next
                If iItemResult.MasterData Is Nothing Then
                    ' Retrieve from SQL Server
                    iItemResult.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap come from per-procedure settings in the
                    ' DataLayer.
                    iItemResult.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem)
                    iItemResult.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem)
                    iItemResult.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem)
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dtblResult As New DataTable
                    Dim msecsBeforeCall As Long = Date.Now.Ticks
                    ' SQLParameters builds a fresh list on each read. The command therefore gets
                    ' parameter objects separate from the ones stored here, and an ADO.NET
                    ' parameter can belong to only one collection.
                    iItemResult.Parameters = iItemResult.SQLParameters
                    Try
                        ' Shown here and hidden in the outer Finally, which also runs on a cache
                        ' hit.
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' OpenConn reports failure by returning False. The thrown exception is
                        ' caught below and turned into a failed Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = iItemResult.QueryTimeout, .CommandText = iItemResult.ProcName}
                        cmd.Parameters.AddRange(iItemResult.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' Fill runs between BeginLoadData and EndLoadData, which suspends
                        ' notifications, index upkeep and constraint checks during the load.
                        dtblResult.BeginLoadData()
                        adapter.Fill(dtblResult)
                        dtblResult.EndLoadData()
                        ' Flag this item if the query limit would be exceeded
                        If dtblResult.Rows.Count > iItemResult.MaxRows Then
                            iItemResult.IsMaxRows = True
                            ' Keeps the first MaxRows rows. With MaxRows 500 and 620 rows
                            ' returned, 500 are kept and the item is flagged. With MaxRows 0, any
                            ' non-empty result gives an empty table with the same columns.
                            dtblResult = If(iItemResult.MaxRows > 0, dtblResult.AsEnumerable.Take(iItemResult.MaxRows).CopyToDataTable, dtblResult.Clone())
                        End If
                        iItemResult.MasterData = dtblResult
                        ' Only a successfully filled item is added to the cache, so failures are
                        ' retried on the next call.
                        CacheItemList.Add(iItemResult)
                        iItemResult.Finalise(webUserName, New Long?(msecsBeforeCall))
                    Catch sqlEx As SqlClient.SqlException
                        iItemResult.Finalise(webUserName, New Long?(msecsBeforeCall), , , sqlEx)
                    Catch ex As Exception
                        iItemResult.Finalise(webUserName, New Long?(msecsBeforeCall), , ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        ' The connection and adapter are released on every path, including
                        ' failures.
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns at once and skips the max-rows handler.
                    If Not iItemResult.Success Then
                        Return iItemResult
                    End If
                End If
                ' This runs for truncated items served from the cache as well as fresh ones, so
                ' the handler can fire every time a capped item is returned.
                If iItemResult.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(iItemResult)
                End If
                ' Assigning to the function name sets the return value, and the Finally below
                ' still runs before control returns.
                [Get] = iItemResult
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Returns a ProcResult whose ReturnValue is the StockTakeItemID the procedure writes back.
        ''' </summary>
        Public Function Save(ByVal ActualItemQty As Decimal?, ByVal ProductID As Integer?, ByVal StockLocationID As Integer?, ByVal StockTakeID As Integer?, ByVal StockTakeItemID As Integer?) As Framework.ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim result As Framework.ProcResult
            ' Flag this for the logging object
            Dim webUserName As String = Nothing

            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))
                ' InputOutput lets the procedure write the ID back into this parameter. It is read
                ' after ExecuteNonQuery.
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockTakeItemID", SqlDbType.Int, ParameterDirection.InputOutput, StockTakeItemID))
                result = New QUAVIRA.Common.DAL.Framework.ProcResult With {
                    .ProcName = "usp_SaveStocktakeItem",
                    .RootName = "StocktakeItem",
                    .Parameters = parameters,
                    .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE
            }
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim msecsBeforeCall As Long = Date.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    ' The timeout is looked up for the save procedure, separately from the one Get
                    ' uses.
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStocktakeItem), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' Read output params here.... specifically the Return Value if required
                    If cmd.Parameters("@StockTakeItemID").Value Is DBNull.Value Then
                        ' A DBNull ID is treated as a failure. This exception reaches the general
                        ' Catch and becomes a failed result.
                        Throw New Exception("No value was returned for " & "StockTakeItemID")
                    End If
                    result.ReturnValue = cmd.Parameters("@StockTakeItemID").Value
                    result.Finalise(webUserName, New Long?(msecsBeforeCall))
                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments, as in Get.
                    result.Finalise(webUserName, New Long?(msecsBeforeCall), , , sqlEx)
                Catch ex As Exception
                    result.Finalise(webUserName, New Long?(msecsBeforeCall), , ex)
                Finally
                    ' We need to expire cache here if we reach this point.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The cache flush runs before the connection closes, on success or failure, so
                    ' even a failed save leaves the related caches empty.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                ' The result is returned even when the save failed, so callers must check its
                ' outcome.
                Return result
            Finally
                ' Paired with the Show call above. It also runs when building the parameters
                ' throws before the hourglass was shown.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears six CacheItemLists reached through the shared DataLayer, including the
        ''' StocktakeItem list. The next Get for any of them then goes to the database.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Add calls here to Flush all related caches
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList)
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList)
            QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)

        End Sub
    End Class

    ''' <summary>
    ''' Holds one result set along with the StocktakeItemID key that is used both as the procedure
    ''' parameter and for exact matching in Get.
    ''' </summary>
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Property StocktakeItemID As Integer?

        ''' <summary>
        ''' Each read calls CreateParameter again and returns a new list. A Nothing StocktakeItemID
        ''' is passed through as the parameter value.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeItemID", SqlDbType.Int, ParameterDirection.Input, StocktakeItemID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns the SQL parameters in a separate list, so changes to it do not affect the list
        ''' SQLParameters builds.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves StocktakeItemID as Nothing.
        ''' </summary>
        Sub New()
            ' Create a private instance of search parameters
        End Sub

        Public Sub New(ByVal StocktakeItemID As Integer?)
            ' Create a private instance of search parameters
            Me.StocktakeItemID = StocktakeItemID
        End Sub

    End Class
    ''' <summary>
    ''' Upper-case column names, each string equal to its member name.
    ''' </summary>
    Public Module Fields

        Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
        Public LOCATIONID As String = "LOCATIONID"
        Public PRODUCTID As String = "PRODUCTID"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKEITEMID As String = "STOCKTAKEITEMID"

    End Module

End Namespace
