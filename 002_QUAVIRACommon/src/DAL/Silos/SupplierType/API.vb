' Reads, saves and deletes supplier types through stored procedures and keeps read results in an
' in-memory cache of CacheItem objects. Get first drops expired items and serves the surviving
' item that expires last. If there is none, it runs usp_GetSupplierType, caps the rows, caches the
' item and hands it to Finalise. Save and Delete run their procedures with ExecuteNonQuery and,
' whatever the outcome, clear this cache and several supplier caches through CacheExpiry. Each
' call sets RENNONOR.LastActivityDateTime and hides the DAL hourglass on exit, and errors in the
' database step go to Finalise and are not rethrown.
Namespace DAL.Silos.SupplierType
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Thread-safe store of cached results. Get takes and re-adds items during its expiry sweep,
    ''' and CacheExpiry clears the list it reaches through RENNONOR.DataLayer.SupplierType.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SupplierType"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Compared against CacheItemID, which Get sets to the tick count at the moment it
            ' queries.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get]() As CacheItem
        Dim Result As New CacheItem
        Result.ProcName = "usp_GetSupplierType"
        Result.RootName = "SupplierType"
        Result.RootDisplayName = "SupplierType"

        Dim webUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            'Remove out of date cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
            Next

            'Get the most recent valid CacheItem from the list
            For Each CacheItem As SupplierType.CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                Result = CacheItem
                Exit For
            Next

            ' Items added by this method always carry a table, so reaching this point means no
            ' cached entry was found.
            If Result.MasterData Is Nothing Then
                ' Ticks give a new ID for each database read, and CacheExists looks items up by
                ' this ID.
                Result.CacheItemID = Date.Now.Ticks
                Result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierType)
                Result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierType)
                Result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierType)

                Dim Conn As New Framework.Connection

                Dim SqlCommand As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim DT As New DataTable
                Dim StartTicks As Long = Date.Now.Ticks

                Result.Parameters = Result.SQLParameters()
                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke
                    ' A failed open becomes an exception, which is caught below and passed to
                    ' Finalise like a query error.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                    SqlCommand = New SqlClient.SqlCommand With {.Connection = Conn.Conn,
                                         .CommandType = CommandType.StoredProcedure,
                                         .CommandTimeout = Result.QueryTimeout,
                                         .CommandText = Result.ProcName}
                    SqlCommand.Parameters.AddRange(Result.SQLParameters.ToArray)
                    adapter.SelectCommand = SqlCommand
                    ' Suspends notifications, index upkeep and constraint checks while Fill loads
                    ' rows, and applies them once at EndLoadData.
                    DT.BeginLoadData()
                    adapter.Fill(DT)
                    DT.EndLoadData()

                    ' Example: MaxRows 500 and 650 rows returned keeps the first 500 and sets
                    ' IsMaxRows. With MaxRows 0 and any row returned, an empty table with the
                    ' same columns is kept.
                    If DT.Rows.Count > Result.MaxRows Then
                        Result.IsMaxRows = True
                        DT = If(Result.MaxRows > 0, DT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable, DT.Clone())
                    End If
                    Result.MasterData = DT

                    ' Reached only after a successful fill and cap, so a failed query is never
                    ' cached; the item is added before Finalise runs.
                    CacheItemList.Add(Result)
                    Result.Finalise(webUserName, StartTicks)
                Catch sqlEx As SqlClient.SqlException
                    Result.Finalise(webUserName, StartTicks, , , sqlEx)
                Catch ex As Exception
                    Result.Finalise(webUserName, StartTicks, , ex)
                Finally
                    ' Runs on success and on error, so the connection and the adapter are released
                    ' either way.
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    adapter.Dispose()
                End Try
                'If No Data Or Error Then Exit This Part
                If Not Result.Success Then Return Result
            End If

            ' Also runs for cache hits, because IsMaxRows stays set on the cached item.
            If Result.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Result)

            Return Result

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveSupplierType and returns the SupplierTypeID that the procedure writes back, in
    ''' Result.ReturnValue.
    ''' </summary>
    Public Function Save(SupplierTypeID As Integer?,
                         SupplierTypeName As String) As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try  'We need to show the HourGlass if called from a DAL Method
            ' InputOutput, so the procedure's value for this parameter can be read after
            ' ExecuteNonQuery.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierTypeID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierTypeName", SqlDbType.VarChar, ParameterDirection.Input, SupplierTypeName))


            Dim  Result As New Framework.ProcResult With {.ProcName = "usp_SaveSupplierType", .RootName = "SupplierType", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke
            Dim Conn As New Framework.Connection

            Dim SqlCommand As SqlClient.SqlCommand
            Dim StartTicks As Long = Date.Now.Ticks
            Try
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                SqlCommand = New SqlClient.SqlCommand With {.Connection = Conn.Conn,
                                         .CommandType = CommandType.StoredProcedure,
                                         .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierType),
                                         .CommandText = Result.ProcName}
                SqlCommand.Parameters.AddRange(parameters.ToArray)
                SqlCommand.ExecuteNonQuery()
                ' A DBNull output counts as a failure and goes to Finalise as an exception,
                ' leaving ReturnValue unset.
                If SqlCommand.Parameters("@SupplierTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SupplierTypeID")
                Result.ReturnValue = SqlCommand.Parameters("@SupplierTypeID").Value

                Result.Finalise(webUserName, StartTicks)

            Catch sqlEx As SqlClient.SqlException
                Result.Finalise(webUserName, StartTicks, , , sqlEx)
            Catch ex As Exception
                Result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' The related caches are cleared in the Finally block, so they are dropped even
                ' when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If Conn IsNot Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

            Return Result
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Save, but with an input-only key, no ReturnValue, and its own timeout and
    ''' cache-expiry call.
    ''' </summary>
    Public Function Delete(SupplierTypeID As Integer?) As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try  'We need to show the HourGlass if called from a DAL Method
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))


            Dim  Result As New Framework.ProcResult With {.ProcName = "usp_DeleteSupplierType", .RootName = "SupplierType", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke
            Dim Conn As New Framework.Connection

            Dim SqlCommand As SqlClient.SqlCommand
            Dim StartTicks As Long = Date.Now.Ticks
            Try
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                SqlCommand = New SqlClient.SqlCommand With {.Connection = Conn.Conn,
                                         .CommandType = CommandType.StoredProcedure,
                                         .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierType),
                                         .CommandText = Result.ProcName}
                SqlCommand.Parameters.AddRange(parameters.ToArray)
                SqlCommand.ExecuteNonQuery()


                Result.Finalise(webUserName, StartTicks)

            Catch sqlEx As SqlClient.SqlException
                Result.Finalise(webUserName, StartTicks, , , sqlEx)
            Catch ex As Exception
                Result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' Caches are cleared here on success and failure alike, before the connection is
                ' closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If Conn IsNot Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

            Return Result
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
