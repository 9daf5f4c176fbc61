Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework.CacheCleaner

Namespace DAL.Silos.SupplierPrice

    ''' <summary>
    ''' Each instance keeps its own cache of Get results. An entry stays until its expiry time
    ''' passes.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SupplierPrice"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns DataTable to viewmodel 
        ''' Uses a MaxRows property, as this could return many rows</summary>
        ''' <param name="SupplierPriceID">The specific supplierprice to load</param>
        ''' <remarks>
        ''' This proc can be called with no parameters to bring back all items.</remarks>
        Public Function [Get](Optional ByVal SupplierPriceID? As Integer = Nothing) As CacheItem

            ' This starts as an empty item for the requested ID. MasterData stays Nothing unless a
            ' cached entry replaces it, and that is the cache-miss test below.
            Dim _Result As CacheItem = New CacheItem(SupplierPriceID)
            _Result.ProcName = "usp_GetSupplierPrice"
            _Result.RootName = "SupplierPrice"
            _Result.RootDisplayName = "SupplierPrice"

            Dim webUserName As String = Nothing

            ' Activity time is updated on cache hits as well as on loads.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                '' Remove Expired Results from the cache:-
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                '' Now check whether we already have this item in the cache and is it acceptable i.e. not a Max Rows item and parameters match?:-
                For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
                    '' Max Rows should only be accepted when we are calling Get(*)
                    If item.IsMaxRows Then
                        '' Max Row cache hit, when no parameters passed
                        If GeneralHelpers.ExactMatch(item.SupplierPriceID, SupplierPriceID) Then
                            ' The loop walks entries with the latest expiry first, so when several
                            ' entries match the same ID the freshest one wins.
                            _Result = item
                            Exit For
                        End If
                    Else
                        '' Else if it is a normal cache item, then check to see parameters are matching, to get correct cache item.
                        '' Remember NULL has a meaning in a parameter, so this might not be a match here:-

                        '' Normal cache hit
                        If GeneralHelpers.ExactMatch(item.SupplierPriceID, SupplierPriceID) Then
                            _Result = item
                            Exit For
                        End If
                    End If
                Next

                ' Entries are only added after a successful fill, so a cached hit already has
                ' MasterData and skips the load.
                If _Result.MasterData Is Nothing Then

                    '' Do not attempt to read parameters in via Get()
                    _Result.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit are read again on every miss, so changed
                    ' settings apply to the next load.
                    _Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierPrice)
                    _Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierPrice)
                    _Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierPrice)

                    '' Load Data from source table:-
                    Dim conn As New Connection, cmd As SqlClient.SqlCommand, adapter As New SqlClient.SqlDataAdapter, _DataTable As New Data.DataTable
                    ' This is taken before the connection opens, so the timing passed to Finalise
                    ' includes connect time.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' The same parameter list is recorded on the result and sent to the proc
                    ' below.
                    _Result.Parameters = _Result.SQLParameters

                    Try
                        If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn _
                                                                  , .CommandType = CommandType.StoredProcedure _
                                                                  , .CommandTimeout = _Result.QueryTimeout _
                                                                  , .CommandText = _Result.ProcName _
                                                                  }
                        '' Add the Params:-
                        cmd.Parameters.AddRange(_Result.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' Constraint checks and index upkeep are suspended during Fill.
                        ' EndLoadData checks constraints again, and a violation lands in the
                        ' general Catch.
                        _DataTable.BeginLoadData()
                        adapter.Fill(_DataTable)
                        _DataTable.EndLoadData()

                        '' Now Handle Max Rows here as usually the sql is split by ID separated by Union which is easier to sort and page...:-
                        If _DataTable.Rows.Count > _Result.MaxRows Then
                            ' The flag is stored on the cached item, so later hits also report the
                            ' truncation.
                            _Result.IsMaxRows = True
                            ' This keeps the first MaxRows rows in the order the proc returned
                            ' them. For example, 1,250 rows with MaxRows 1,000 leaves rows 1 to
                            ' 1,000. A limit of zero or less keeps an empty table with the same
                            ' columns.
                            _DataTable = If(_Result.MaxRows > 0, _DataTable.AsEnumerable.Take(_Result.MaxRows).CopyToDataTable, _DataTable.Clone())
                        End If

                        ' This is reached only when the fill succeeded, so failed loads are never
                        ' cached and the next call retries.
                        _Result.MasterData = _DataTable

                        '' Add to the Cache:-
                        CacheItemList.Add(_Result)

                        _Result.Finalise(webUserName, startTicks)
                    Catch SQLEx As SqlException
                        ' SqlException must be caught before Exception. Otherwise the general
                        ' handler would take it and the SQL error slot of Finalise would stay
                        ' empty.
                        _Result.Finalise(webUserName, startTicks, , , SQLEx)
                    Catch ex As Exception
                        _Result.Finalise(webUserName, startTicks, , ex)
                    Finally
                        '' Close the DB when we are done:-
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        ' The adapter is disposed even when the fill threw.
                        adapter.Dispose()
                    End Try

                    '' Optionally Display any Error, catch by Calling routine via Return Object:-
                    If Not _Result.Success Then
                        ' Failures return before the row-limit handler, so the handler only ever
                        ' sees loaded data.
                        Return _Result
                    End If
                End If

                '' Apply MaxRows Event:-
                If _Result.IsMaxRows Then
                    ' This is raised on every Get that returns a truncated item, whether cached or
                    ' freshly loaded.
                    If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then RENNONOR.HandleDALIsMaxRows.Invoke(_Result)
                End If

                Return _Result

            Finally
                ' This runs on every path, including cache hits where the hourglass was never
                ' shown.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves a row into the table returning any changed data</summary>
        Public Function Save(ByVal BatchPrice? As Decimal _
            , ByVal BatchSize? As Integer _
            , ByVal ProductID? As Integer _
            , ByVal SupplierPriceID? As Integer _
            , ByVal SupplierQuoteID? As Integer _
            ) As ProcResult

            ' result is assigned before the inner Try, so every Catch has an object to finalise.
            Dim result As ProcResult, parameters As New List(Of SqlClient.SqlParameter), webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("BatchPrice", SqlDbType.Money, ParameterDirection.Input, BatchPrice))
                parameters.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                ' The parameter is InputOutput so the proc can write the saved row's ID back; it
                ' is read after execution.
                parameters.Add(ParameterHelper.CreateParameter("SupplierPriceID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierPriceID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))

                result = New ProcResult() With {.ProcName = "usp_SaveSupplierPrice" _
                                                 , .RootName = "SupplierPrice" _
                                                 , .Parameters = parameters _
                                                 , .ProcType = Enums.ProcType.SAVE _
                                                 }

                ' The hourglass is shown only after the parameters are built. If building throws,
                ' the outer Finally still hides it and the exception reaches the caller.
                If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

                '' Load Data from source table:-
                Dim conn As New Connection, cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn _
                                                              , .CommandType = CommandType.StoredProcedure _
                                                              , .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierPrice) _
                                                              , .CommandText = result.ProcName _
                                                              }
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    '' So now we can finally handle the SupplierPriceID's value:-
                    If cmd.Parameters("@SupplierPriceID").Value Is DBNull.Value Then
                        ' A missing ID is treated as a failed save. This exception is recorded by
                        ' the general Catch rather than raised to the caller.
                        Throw New Exception("No value was returned for SupplierPriceID")
                    End If
                    ' The indexer finds the parameter only if it was created under the name
                    ' "@SupplierPriceID". Otherwise it throws and the save is reported as failed.
                    result.ReturnValue = CType(cmd.Parameters("@SupplierPriceID").Value, Integer?)

                    result.Finalise(webUserName, startTicks)
                Catch SQLEx As SqlException
                    result.Finalise(webUserName, startTicks, , , SQLEx)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally

                    '' Expire any supplierprice cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    '' Close the DB when we are done:-
                    If conn IsNot Nothing Then conn.CloseConn()
                    ' The related caches above are expired even when the save failed or threw.
                    conn.Dispose()
                End Try

                Return result

            Finally
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
            End Try
        End Function


        Public Function Delete(
            ByVal SupplierPriceID? As Integer
            ) As ProcResult

            Dim result As ProcResult, parameters As New List(Of SqlClient.SqlParameter), webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("SupplierPriceID", SqlDbType.Int, ParameterDirection.Input, SupplierPriceID))

                result = New ProcResult() With {.ProcName = "usp_DeleteSupplierPrice" _
                                                 , .RootName = "SupplierPrice" _
                                                 , .Parameters = parameters _
                                                 , .ProcType = Enums.ProcType.DELETE _
                                                 }

                If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

                '' Load Data from source table:-
                Dim conn As New Connection, cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn _
                                                              , .CommandType = CommandType.StoredProcedure _
                                                              , .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierPrice) _
                                                              , .CommandText = result.ProcName _
                                                              }
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The affected-row count is ignored, so success means the proc raised no
                    ' error, not that a row was removed.
                    cmd.ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks)
                Catch SQLEx As SqlException
                    result.Finalise(webUserName, startTicks, , , SQLEx)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' This runs on failure too, so caches are cleared whether or not the delete
                    ' took effect.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    '' Close the DB when we are done:-
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
            End Try
        End Function

    End Class

End Namespace
