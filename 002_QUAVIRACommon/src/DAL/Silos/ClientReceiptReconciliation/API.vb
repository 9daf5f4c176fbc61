' Reads, saves and deletes client receipt reconciliation rows through three stored procedures, and
' keeps an in-memory cache of read results for each API instance. A read first drops expired cache
' entries, then looks for a cached result whose filters cover the request. If none is found, it
' runs the query, caps the rows at a configured limit, and stores the result. In every case the
' returned data is narrowed through ApplyLinq. Save and Delete run their procedures directly and
' always trigger related cache expiry, so later reads do not serve data that has changed.
Namespace DAL.Silos.ClientReceiptReconciliation

    Public Class API

        ''' <summary>
        ''' Supplies server, database, user name and password for every connection this instance
        ''' opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Holds the cached read results. Each API instance has its own collection, and the
        ''' collection is concurrent so that several threads can add and take items.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientReceiptReconciliation"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Only stores the credentials; no connection is opened until a method runs.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Get ClientReceiptReconciliation data.
        ''' </summary>
        Public Function [Get](
          Optional ByVal DateFrom As DateTime? = Nothing,
Optional ByVal DateTo As DateTime? = Nothing,
Optional ByVal ClientID As Integer? = Nothing,
Optional ByVal LocationID As Integer? = Nothing,
Optional ByVal PaymentMethodID As Integer? = Nothing,
Optional ByVal SalesOrderID As Integer? = Nothing,
Optional ByVal IsNotWWAgency As Boolean = Nothing,
Optional ByVal IsWWAgency As Boolean = Nothing
            ) As CacheItem
            Dim result As CacheItem
            Dim i As CacheItem
            ' Init the cache item with a blank master data
            i = New CacheItem(
                DateFrom,
DateTo,
ClientID,
LocationID,
PaymentMethodID,
SalesOrderID,
IsNotWWAgency,
IsWWAgency
            )
            With i
                .ProcName = "usp_GetClientReceiptReconciliation"
                .RootName = "ClientReceiptReconciliation"
                .RootDisplayName = "ClientReceiptReconciliation"
            End With
            Dim webUserName As String = Nothing

            ' Records activity before any cache or database work, so a read served from the cache
            ' also counts as activity.
            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Remove expired items
                If CacheItemList.Any(Function(item) item.ExpiryDateTime <= DateTime.Now) Then
                    Dim keptItems As New List(Of CacheItem)
                    Dim takenItem As CacheItem = Nothing
                    While CacheItemList.TryTake(takenItem)
                        ' The time is checked again for each item. An item that expires between
                        ' the Any check and this loop is dropped as well.
                        If takenItem.ExpiryDateTime > DateTime.Now Then keptItems.Add(takenItem)
                    End While
                    For Each keptItem In keptItems
                        CacheItemList.Add(keptItem)
                    Next
                End If

                ' Get any matching and non-expired cache item ordered by the latest created item first then get its MasterData.
                For Each item In (From cacheItem In CacheItemList Order By cacheItem.ExpiryDateTime Descending)

                    ' Check if the item has MaxRows
                    If item.IsMaxRows Then
                        ' Check for exact match
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotWWAgency, IsNotWWAgency) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.IsWWAgency, IsWWAgency) Then
                            i = item
                            Exit For
                        End If
                    Else
                        ' Check if master parameters are equal including DateFrom/DateTo/ClientID/LocationID/PaymentMethodID/SalesOrderID/IsNotWWAgency/IsWWAgency
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then Continue For
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then Continue For
                        If item.ClientID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        If item.LocationID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For
                        If item.PaymentMethodID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.PaymentMethodID, PaymentMethodID) Then Continue For
                        If item.SalesOrderID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                        ' For the boolean filters, a cached False means no filter was applied.
                        ' Only a cached True has to equal the requested value.
                        If item.IsNotWWAgency AndAlso item.IsNotWWAgency <> IsNotWWAgency Then Continue For
                        If item.IsWWAgency AndAlso item.IsWWAgency <> IsWWAgency Then Continue For
                        i = item
                        Exit For
                    End If
                Next

                ' Get the master data if there aren't any existing data in the cache item
                If i.MasterData Is Nothing Then
                    ' The tick count serves as the item ID. Two items created in the same tick
                    ' share one, and CacheExists still reports True for it.
                    i.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap are looked up for this procedure each
                    ' time a load happens.
                    i.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientReceiptReconciliation)
                    i.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientReceiptReconciliation)
                    i.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientReceiptReconciliation)
                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Passed to Finalise as the start time of the call.
                    Dim startTicks As Long = DateTime.Now.Ticks
                    i.Parameters = i.SQLParameters
                    Try
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' Throws so that a failed connection goes through the general catch below
                        ' with the connection's error message.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = i.QueryTimeout, .CommandText = i.ProcName}
                        cmd.Parameters.AddRange(i.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' Load mode suspends notifications and constraint checks while Fill adds
                        ' the rows, then EndLoadData applies them once.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount = dt.Rows.Count
                        ' Get MaxRows
                        If rowCount > i.MaxRows Then
                            i.IsMaxRows = True
                            dt = If(i.MaxRows > 0, dt.AsEnumerable.Take(i.MaxRows).CopyToDataTable, dt.Clone())
                        End If
                        i.MasterData = dt
                        ' The item is added only after a successful fill, so failed loads are
                        ' never cached.
                        CacheItemList.Add(i)
                        i.Finalise(webUserName, startTicks)
                    Catch ex As SqlClient.SqlException
                        i.Finalise(webUserName, startTicks, , , ex)
                    Catch ex As Exception
                        i.Finalise(webUserName, startTicks, , ex)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released either way.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' On failure, the loaded item itself is returned with its error state, and the
                    ' ApplyLinq narrowing is skipped.
                    If Not i.Success Then
                        Return i
                    End If

                End If
                ' The handler runs for both freshly loaded and cached truncated items, so each
                ' read of partial data is reported.
                If i.IsMaxRows Then
                    Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(i)
                End If

                ' Narrows the matched data to this request's filters. Dates are not passed,
                ' because the match above already required them to be equal.
                result = i.ApplyLinq(
                   ClientID,
LocationID,
PaymentMethodID,
SalesOrderID,
IsNotWWAgency,
IsWWAgency)
            Finally
                ' Runs even if the cache lookup or ApplyLinq throws, so the hourglass that was
                ' shown during loading is always hidden.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            Return result

        End Function

        ''' <summary>
        ''' Save ClientReceiptReconciliation data.
        ''' </summary>
        Public Function Save(
          ByVal ClientReceiptID As Integer?, ByVal SalesOrderID As Integer?
        ) As DAL.Framework.ProcResult
            Dim result As DAL.Framework.ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientReceiptID", SqlDbType.Int, ParameterDirection.Input, ClientReceiptID))
                ' InputOutput, so the procedure can send back the SalesOrderID it saved against.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))

                ' The result object carries the procedure name, parameters and type into Finalise.
                result = New DAL.Framework.ProcResult With {.ProcName = "usp_SaveClientReceiptReconciliation", .RootName = "ClientReceiptReconciliation", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE}
                ' Save DB data
                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    ' The timeout comes from the save procedure's own setting, not the read
                    ' setting.
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientReceiptReconciliation), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' If the output parameter comes back without a value, this is treated as a
                    ' failure through the general catch, so ReturnValue is never set to DBNull.
                    If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderID")
                    ' The lookup by "@SalesOrderID" depends on CreateParameter giving the
                    ' parameter that name; a different name would throw here and be reported as a
                    ' failure.
                    result.ReturnValue = cmd.Parameters("@SalesOrderID").Value
                    result.Finalise(webUserName, startTicks)
                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Cache expiry runs in Finally, so related caches are cleared even when the
                    ' save fails.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Delete ClientReceiptReconciliation data.
        ''' </summary>
        Public Function Delete(
          ByVal ClientReceiptID As Integer?, ByVal SalesOrderID As Integer?
        ) As DAL.Framework.ProcResult
            Dim result As DAL.Framework.ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientReceiptID", SqlDbType.Int, ParameterDirection.Input, ClientReceiptID))
                ' Both parameters are input only, so a delete reports only success or failure and
                ' no ReturnValue.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                result = New DAL.Framework.ProcResult With {.ProcName = "usp_DeleteClientReceiptReconciliation", .RootName = "ClientReceiptReconciliation", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.DELETE}
                Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    ' The timeout comes from the delete procedure's own setting.
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientReceiptReconciliation), .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks)
                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' As with Save, expiry runs whether or not the delete succeeded, before the
                    ' connection is closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            ' Success or error details are whatever Finalise recorded on the result.
            Return result

        End Function

    End Class

End Namespace
