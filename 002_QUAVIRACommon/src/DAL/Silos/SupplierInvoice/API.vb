' Reads, saves and deletes supplier invoices through stored procedures, and keeps read results in
' an in-memory list of CacheItem objects. Get first drops expired items. It then looks for a
' cached item whose filters can serve the request. Only on a miss does it open a connection, fill
' a DataTable, trim the table to the configured row limit and add the item to CacheItemList. Save
' and Delete run their procedures directly and, whether they succeed or fail, clear related caches
' through CacheExpiry. Each method catches its errors and passes them to Finalise on the object it
' returns.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace DAL.Silos.SupplierInvoice

    Public Class API
        ''' <summary>
        ''' Set once at construction and used by every OpenConn call in this class.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance. Items are added only after a successful fetch,
        ''' and leave through the expiry pass in Get or through a Clear call.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SupplierInvoice"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From i As QUAVIRA.Common.DAL.Silos.SupplierInvoice.CacheItem In Me.CacheItemList Where i.CacheItemID = id).Any()
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every filter is optional. A failed fetch returns the unfiltered item; otherwise the
        ''' caller gets what ApplyLinq produces from the matched or freshly loaded item.
        ''' </summary>
        Public Function [Get](Optional ByVal DateFrom As Date? = Nothing, Optional ByVal DateTo As Date? = Nothing, Optional ByVal DBSearchText As String = Nothing, Optional ByVal CurrencyID As Int32? = Nothing, Optional ByVal InvoiceID As Int32? = Nothing, Optional ByVal SupplierID As Int32? = Nothing) As QUAVIRA.Common.DAL.Silos.SupplierInvoice.CacheItem
            ' The item starts empty, holding only the requested filters, and is replaced if a
            ' cached item matches. MasterData staying Nothing is what later signals a miss.
            ' webUserName stays Nothing for every Finalise call in this class.
            Dim result = New QUAVIRA.Common.DAL.Silos.SupplierInvoice.CacheItem(DateFrom, DateTo, DBSearchText, CurrencyID, InvoiceID, SupplierID) With {.ProcName = "usp_GetSupplierInvoice", .RootName = "SupplierInvoice", .RootDisplayName = "SupplierInvoice"}, webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'clear out all the expired cache items
                For i As Integer = 1 To Me.CacheItemList.Count
                    ' Each item is taken once and put back only if it has not expired, so after
                    ' Count iterations the expired ones are gone. Count is read once when the loop
                    ' starts, and an iteration where TryTake finds nothing does nothing.
                    Dim taken As QUAVIRA.Common.DAL.Silos.SupplierInvoice.CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
                Next

                'look for reusable cached items
                'make sure we look at the largest cache item rather than the most recent
                For Each i As QUAVIRA.Common.DAL.Silos.SupplierInvoice.CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                  ' The first match in the ordering wins. A truncated item holds only the first
                  ' MaxRows rows of its query, so it can only serve the identical query, including
                  ' the three ID filters that ApplyLinq could otherwise narrow.
                  If i.IsMaxRows Then
                        If (ExactMatch(i.DateFrom, DateFrom)) AndAlso
                           (ExactMatch(i.DateTo, DateTo)) AndAlso
                           (ExactMatch(i.DBSearchText, DBSearchText)) AndAlso
                           (ExactMatch(i.CurrencyID, CurrencyID)) AndAlso
                           (ExactMatch(i.InvoiceID, InvoiceID)) AndAlso
                           (ExactMatch(i.SupplierID, SupplierID)) Then
                          result = i
                          Exit For
                        End If
                    Else
                        'not max rows so we have all the records
                        'just need to apply linq to get the subset we want
                        If ExactMatch(i.DateFrom, DateFrom) Then
                            If ExactMatch(i.DateTo, DateTo) Then
                                ' Dates and search text change what the procedure returns, so they
                                ' must match. The VB string = treats Nothing and an empty string
                                ' as equal here.
                                If i.DBSearchText = DBSearchText Then
                                    ' A cached ID filter of Nothing means the item holds rows for
                                    ' every value, which ApplyLinq can narrow later. For example,
                                    ' an item cached with CurrencyID Nothing serves a request for
                                    ' CurrencyID 3. A cached non-Nothing filter serves only a
                                    ' request that ExactMatch accepts.
                                    If i.CurrencyID Is Nothing OrElse Not i.CurrencyID Is Nothing AndAlso ExactMatch(i.CurrencyID, CurrencyID) Then
                                        If i.InvoiceID Is Nothing OrElse Not i.InvoiceID Is Nothing AndAlso ExactMatch(i.InvoiceID, InvoiceID) Then
                                            If i.SupplierID Is Nothing OrElse Not i.SupplierID Is Nothing AndAlso ExactMatch(i.SupplierID, SupplierID) Then
                                                result = i
                                                Exit For

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Every item gets MasterData before it is added to the list, so Nothing here means
                ' no cached item matched.
                If result.MasterData Is Nothing Then
                'we did not find a cached item so create one and fill it
                result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are read per procedure on each miss and
                ' stored on the new item. Items already cached keep the values they were created
                ' with.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierInvoice)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierInvoice)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierInvoice)
                Dim conn As New Connection(),
                    cmd As SqlCommand,
                    adapter As New SqlDataAdapter,
                    dt As New DataTable,
                    queryStart As Long = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    ' Shown only on a cache miss; the outer Finally hides it on every exit.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception, so it reaches the general Catch
                    ' and is finalised with the connection's error text.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = result.QueryTimeout,
                                               .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' BeginLoadData and EndLoadData wrap the Fill so constraint checks and
                        ' index upkeep are suspended while rows load.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        ' For example, MaxRows 500 with 620 rows gives IsMaxRows True and keeps
                        ' the first 500 rows. With MaxRows 0 any non-empty result, and with a
                        ' negative MaxRows any result at all, becomes an empty Clone that keeps
                        ' only the columns, because CopyToDataTable throws on a sequence with no
                        ' rows.
                        If dt.Rows.Count > result.MaxRows Then
                            'need to remove any excess rows from the fully loaded cache 
                            result.IsMaxRows = True
                            dt = If(result.MaxRows > 0, dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable(), dt.Clone())
                        End If
                        'attach the data table to the cache item
                        result.MasterData = dt
                        'attach the cache item to the persistant list
                        Me.CacheItemList.Add(result)
                        result.Finalise(webUserName, queryStart, Nothing, Nothing, Nothing, False)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    ' A SqlException goes in the fifth argument of Finalise and any other
                    ' exception in the fourth. On success neither is passed.
                    result.Finalise(webUserName, queryStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, queryStart, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed item is returned unfiltered and without the max-rows callback. It was
                ' never added to the cache, since the Add only follows a successful Fill.
                If Not result.Success Then
                    Return result
                End If
            End If
            ' This also runs for cache hits, so a reused truncated item raises the callback each
            ' time it is returned.
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            ' Only the three ID filters are applied here, because the cache lookup already
            ' required dates and search text to match exactly.
            Return result.ApplyLinq(CurrencyID, InvoiceID, SupplierID)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Saves one invoice through usp_SaveSupplierInvoice and puts the InvoiceID the procedure
        ''' returns into ReturnValue. Errors come back in the result through Finalise rather than
        ''' being thrown.
        ''' </summary>
        Public Function Save(ByVal CurrencyID As Int32?, ByVal InvoiceDate As Date?, ByVal InvoiceID As Int32?, ByVal InvoiceNo As String, ByVal Notes As String, ByVal SupplierID As Int32?, ByVal TotalExcVAT As Decimal?, ByVal TotalIncVAT As Decimal?, ByVal TotalVAT As Decimal?) As ProcResult
            Dim parameters As New List(Of SqlParameter), webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                parameters.Add(ParameterHelper.CreateParameter("InvoiceDate", SqlDbType.Date, ParameterDirection.Input, InvoiceDate))
                ' InputOutput, so one parameter carries the given ID in and the procedure's ID
                ' back out.
                parameters.Add(ParameterHelper.CreateParameter("InvoiceID", SqlDbType.Int, ParameterDirection.InputOutput, InvoiceID))
                parameters.Add(ParameterHelper.CreateParameter("InvoiceNo", SqlDbType.VarChar, ParameterDirection.Input, InvoiceNo))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                parameters.Add(ParameterHelper.CreateParameter("TotalExcVAT", SqlDbType.Money, ParameterDirection.Input, TotalExcVAT))
                parameters.Add(ParameterHelper.CreateParameter("TotalIncVAT", SqlDbType.Money, ParameterDirection.Input, TotalIncVAT))
                parameters.Add(ParameterHelper.CreateParameter("TotalVAT", SqlDbType.Money, ParameterDirection.Input, TotalVAT))
                Dim result As New ProcResult With {.ProcName = "usp_SaveSupplierInvoice",
                                           .RootName = "SupplierInvoice",
                                           .Parameters = parameters,
                                           .ProcType = [Constants].Enums.ProcType.SAVE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection(),
                    cmd As SqlCommand,
                    queryStart As Long = Date.Now.Ticks
                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierInvoice),
                                               .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)
                        cmd.ExecuteNonQuery()
                        ' The indexer lookup needs a parameter named "@InvoiceID" in the
                        ' collection. A DBNull output is treated as a failure and finalised by the
                        ' general Catch.
                        If cmd.Parameters("@InvoiceID").Value IsNot DBNull.Value Then
                            result.ReturnValue = cmd.Parameters("@InvoiceID").Value
                        Else
                            Throw New Exception("No value was returned for InvoiceID")
                        End If
                        result.Finalise(webUserName, queryStart, Nothing, Nothing, Nothing, False)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    result.Finalise(webUserName, queryStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, queryStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so the listed caches are emptied even
                    ' when nothing was written.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one invoice by ID. Like Save, it returns a ProcResult and reports errors through
        ''' Finalise instead of throwing them.
        ''' </summary>
        Public Function Delete(ByVal InvoiceID As Int32?) As ProcResult
            Dim parameters As New List(Of SqlParameter), webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("InvoiceID", SqlDbType.Int, ParameterDirection.Input, InvoiceID))
                Dim result As New ProcResult With {.ProcName = "usp_DeleteSupplierInvoice",
                                           .RootName = "SupplierInvoice",
                                           .Parameters = parameters,
                                           .ProcType = [Constants].Enums.ProcType.DELETE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection(),
                    cmd As SqlCommand,
                    queryStart As Long = Date.Now.Ticks
                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplierInvoice),
                                               .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)
                        ' No output parameter is read; the result depends only on whether
                        ' ExecuteNonQuery completes.
                        cmd.ExecuteNonQuery()
                        result.Finalise(webUserName, queryStart, Nothing, Nothing, Nothing, False)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    result.Finalise(webUserName, queryStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, queryStart, Nothing, ex, Nothing, False)
                Finally
                    ' Clears a wider set than Save, including the purchase order caches, whether
                    ' or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
