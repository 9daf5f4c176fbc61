' Reads and writes the WooCommerce import log through two stored procedures, and keeps an
' in-memory cache of read results. Get first drops expired cache entries and then looks for a
' cached entry whose filters can serve the request. Only when none fits does it fill a DataTable
' from usp_GetWooCommerceImport_Log, trim it to the configured row limit and store it; ApplyLinq
' then narrows the returned item. Execute runs usp_ProcessWooCommerceImport_Log, returns the LogID
' output and any server info messages, and then clears this cache and related ones through
' CacheExpiry. Both methods stamp RENNONOR.LastActivityDateTime and wrap their work in the
' hourglass callbacks.
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Log
Public Class API

    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Collects SQL Server info messages for the Execute call in progress; Execute replaces it with
    ''' a new builder before opening the connection and hands it to the result in Finally.
    ''' </summary>
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Holds entries together with their loaded MasterData; Get removes expired entries and adds
    ''' newly loaded ones.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceImport_Log"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached or freshly loaded CacheItem for the date range, error flag and order
    ''' number. IsCurrentError is a Boolean whose default is Nothing, so omitting it passes False.
    ''' </summary>
    Public Function [Get](Optional DateFrom As Date? = Nothing, _
                          Optional DateTo As Date? = Nothing, _
                          Optional IsCurrentError As Boolean = Nothing, _
                          Optional SalesOrderWooCommerceNo As Integer? = Nothing) As CacheItem

        ' Starts as a blank item carrying the request filters; a cache match replaces it, and if
        ' nothing matches it is kept and loaded.
        Dim currentItem As New CacheItem(DateFrom, _
                                         DateTo, _
                                         IsCurrentError, _
                                         SalesOrderWooCommerceNo)
        currentItem.ProcName = "usp_GetWooCommerceImport_Log"
        currentItem.RootName = "WooCommerceImport_Log"
        currentItem.RootDisplayName = "WooCommerceImport_Log"
        Dim webUserName As String = Nothing

        ' Updated on every call, whether or not the cache is hit.
        RENNONOR.LastActivityDateTime = Now()

        Try
            '//remove expired cache
            For i As Integer = 1 To CacheItemList.Count
                ' Count is read once when the loop starts, so the loop takes that many items; with
                ' the default queue ordering, each taken item that has not yet expired goes back
                ' at the end, and expired ones are dropped.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            '//is cache item already in the list and not expired
            For Each item In (From c In CacheItemList Order By c.ExpiryDateTime Descending)
                ' Entries are tried latest-expiring first. A truncated (IsMaxRows) entry holds
                ' only part of the rows, so it can serve only a request whose four filters are
                ' exactly the same.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso _
                       GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso _
                       GeneralHelpers.ExactMatch(item.IsCurrentError, IsCurrentError) AndAlso _
                       GeneralHelpers.ExactMatch(item.SalesOrderWooCommerceNo, SalesOrderWooCommerceNo) _
                       Then
                        currentItem = item
                        Exit For
                    End If
                Else
                    ' A complete entry must match both dates exactly but may be broader on the
                    ' other two filters: one loaded with IsCurrentError False or with no order
                    ' number counts as covering any value, and ApplyLinq narrows it afterwards.
                    ' Example: an entry for (D1, D2, False, Nothing) serves a request for (D1, D2,
                    ' True, 1234), while an entry for (D1, D2, True, Nothing) is skipped for a
                    ' request with False.
                    If Not GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then Continue For
                    If Not GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then Continue For
                    If item.IsCurrentError AndAlso item.IsCurrentError <> IsCurrentError Then Continue For
                    If item.SalesOrderWooCommerceNo.HasValue _
                    AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderWooCommerceNo, SalesOrderWooCommerceNo) Then Continue For

                    currentItem = item
                    Exit For
                End If
            Next

            '//is cache item populated?
            If currentItem.MasterData Is Nothing Then
                ' Entries enter the cache only after MasterData is set, so reaching here means
                ' nothing matched. The ID is the current tick count, and the timeout, expiry and
                ' row limit are looked up for this proc.
                currentItem.CacheItemID = Now.Ticks
                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceImport_Log)
                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceImport_Log)
                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceImport_Log)
                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dtReturn As New DataTable
                Dim startTicks As Long = Now.Ticks

                currentItem.Parameters = currentItem.SQLParameters

                Try
                    ' The hourglass is shown only when the database is hit; the outer Finally
                    ' hides it on every path, including cache hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so that the general Catch below
                    ' records it, with conn.ConnectionError as the message.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = currentItem.QueryTimeout
                    cmd.CommandText = currentItem.ProcName
                    cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill loads the rows; EndLoadData restores them.
                    dtReturn.BeginLoadData()
                    adapter.Fill(dtReturn)
                    dtReturn.EndLoadData()

                    ' When MaxRows is Nothing the lifted comparison gives Nothing, which If treats
                    ' as False, so no limit applies. Example: 1,200 rows with MaxRows 1,000 keeps
                    ' the first 1,000 and sets IsMaxRows. A limit of 0 or less keeps only the
                    ' columns through Clone, because CopyToDataTable throws on an empty sequence.
                    If dtReturn.Rows.Count > currentItem.MaxRows Then
                        currentItem.IsMaxRows = True
                        dtReturn = If(currentItem.MaxRows.Value > 0, dtReturn.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable, dtReturn.Clone())
                    End If

                    currentItem.MasterData = dtReturn
                    ' Only a fill that did not throw reaches this point, so a failed load never
                    ' enters the cache.
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(webUserName, startTicks)

                Catch sqlex As SqlClient.SqlException
                    currentItem.Finalise(webUserName, startTicks, sqlException:=sqlex)
                Catch ex As Exception
                    currentItem.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Closes and disposes the connection and the adapter whether Fill succeeded or
                    ' threw.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns without the max-rows callback and without ApplyLinq
                ' filtering.
                If Not currentItem.Success Then Return currentItem
            End If

            ' Also runs on cache hits, because the flag is stored on the cached item.
            If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)
            ' Applies the two filters that a broader cached entry may not have applied; the dates
            ' are not passed because a match always has them exactly.
            Return currentItem.ApplyLinq(IsCurrentError, SalesOrderWooCommerceNo)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Records one import attempt through usp_ProcessWooCommerceImport_Log and returns a ProcResult
    ''' whose ReturnValue is the LogID the proc sends back. Each Boolean parameter is False when
    ''' omitted.
    ''' </summary>
    Public Function Execute(Optional ClientID As Integer? = Nothing, _
                            Optional ErrorMessage As String = Nothing, _
                            Optional IsClientReceiptSuccess As Boolean = Nothing, _
                            Optional IsClientSuccess As Boolean = Nothing, _
                            Optional IsInvoiceContactSuccess As Boolean = Nothing, _
                            Optional IsSalesOrderLineSuccess As Boolean = Nothing, _
                            Optional IsSalesOrderSuccess As Boolean = Nothing, _
                            Optional LogID As Integer? = Nothing, _
                            Optional SalesOrderWooCommerceID As Integer? = Nothing, _
                            Optional SalesOrderWooCommerceNo As Integer? = Nothing, _
                            Optional WooCommerceCreatedDateTime As Date? = Nothing, _
                            Optional WooCommerceLineItemCount As Integer? = Nothing) _
                            As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Now()

        Try
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, ErrorMessage))
            parameters.Add(ParameterHelper.CreateParameter("IsClientReceiptSuccess", SqlDbType.Bit, ParameterDirection.Input, IsClientReceiptSuccess))
            parameters.Add(ParameterHelper.CreateParameter("IsClientSuccess", SqlDbType.Bit, ParameterDirection.Input, IsClientSuccess))
            parameters.Add(ParameterHelper.CreateParameter("IsInvoiceContactSuccess", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceContactSuccess))
            parameters.Add(ParameterHelper.CreateParameter("IsSalesOrderLineSuccess", SqlDbType.Bit, ParameterDirection.Input, IsSalesOrderLineSuccess))
            parameters.Add(ParameterHelper.CreateParameter("IsSalesOrderSuccess", SqlDbType.Bit, ParameterDirection.Input, IsSalesOrderSuccess))
            ' //output
            parameters.Add(ParameterHelper.CreateParameter("LogID", SqlDbType.Int, ParameterDirection.InputOutput, LogID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderWooCommerceID", SqlDbType.Int, ParameterDirection.Input, SalesOrderWooCommerceID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderWooCommerceNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderWooCommerceNo))
            parameters.Add(ParameterHelper.CreateParameter("WooCommerceCreatedDateTime", SqlDbType.DateTime, ParameterDirection.Input, WooCommerceCreatedDateTime))
            parameters.Add(ParameterHelper.CreateParameter("WooCommerceLineItemCount", SqlDbType.Int, ParameterDirection.Input, WooCommerceLineItemCount))

            Dim result As New ProcResult
            With result
                .ProcName = "usp_ProcessWooCommerceImport_Log"
                .RootName = "WooCommerceImport_Log"
                .Parameters = parameters
                .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.PROCESS
            End With

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlClient.SqlCommand()
            Dim startTicks As Long = Now.Ticks

            Try
                ' Reset on each call so that Information holds only this execution's messages.
                _infoMessage = New StringBuilder()
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceImport_Log)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                ' InfoMessage fires for PRINT and low-severity server messages; the handler is
                ' detached again in Finally.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                ' A DBNull LogID becomes Nothing; otherwise the boxed Integer is unboxed into
                ' Integer?.
                If cmd.Parameters("@LogID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = DirectCast(cmd.Parameters("@LogID").Value, Integer?)
                End If

                result.Finalise(webUserName, startTicks)

            Catch sqlex As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, sqlException:=sqlex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, exception:=ex)
            Finally
                ' Assigned on success and failure alike, so messages received before an error are
                ' kept.
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs even when the proc failed, so related caches are cleared after every
                ' attempt.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Appends each server message on its own line to the builder for the current Execute call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
