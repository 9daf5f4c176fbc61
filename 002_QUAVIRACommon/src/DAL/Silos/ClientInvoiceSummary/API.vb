Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientInvoiceSummary
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientInvoiceSummary"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal StatementDateFrom As Date? = Nothing, Optional ByVal StatementDateTo As Date? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ClientInvoiceSummaryID As Integer? = Nothing, Optional ByVal IsNotSent As Boolean = False, Optional ByVal IsNotWWAgency As Boolean = False, Optional ByVal IsWWAgency As Boolean = False) As CacheItem

        ' Local variables.
        Dim item = New CacheItem(StatementDateFrom, StatementDateTo, ClientID, ClientInvoiceSummaryID, IsNotSent, IsNotWWAgency, IsWWAgency)
        Dim webUserName As String = Nothing

        item.ProcName = "usp_GetClientInvoiceSummary"
        item.RootName = "ClientInvoiceSummary"
        item.RootDisplayName = "ClientInvoiceSummary"
        RENNONOR.LastActivityDateTime = Date.Now()

        ' The Finally below hides the hour glass on every exit, including cache hits where it was
        ' never shown.
        Try

            ' Expire those entries whose cache item lives have expired.
            For pass = 1 To CacheItemList.Count
                Dim queuedItem As CacheItem = Nothing
                If CacheItemList.TryTake(queuedItem) AndAlso queuedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(queuedItem)
            Next

            ' Find an item (if any) in the cache that matches the passed parameters.
            For Each cacheItem In CacheItemList.OrderByDescending(Function(datedItem) datedItem.ExpiryDateTime)
                ' Items are visited latest expiry first, so the most recently cached match is
                ' reused. A truncated result is reused only when every parameter matches exactly,
                ' since rows needed by a narrower request may have been cut.
                If cacheItem.IsMaxRows Then
                    If ExactMatch(cacheItem.StatementDateFrom, StatementDateFrom) AndAlso ExactMatch(cacheItem.StatementDateTo, StatementDateTo) AndAlso ExactMatch(cacheItem.ClientID, ClientID) AndAlso ExactMatch(cacheItem.ClientInvoiceSummaryID, ClientInvoiceSummaryID) AndAlso ExactMatch(cacheItem.IsNotSent, IsNotSent) AndAlso ExactMatch(cacheItem.IsNotWWAgency, IsNotWWAgency) AndAlso ExactMatch(cacheItem.IsWWAgency, IsWWAgency) Then
                        item = cacheItem
                        Exit For
                    End If
                Else
                    ' A complete result can serve a narrower request, because ApplyLinq filters it
                    ' afterwards. Dates must match exactly. A cached Nothing ID covers any ID. A
                    ' cached False flag covers either value, but a cached True flag needs True.
                    If Not ExactMatch(cacheItem.StatementDateFrom, StatementDateFrom) Then Continue For
                    If Not ExactMatch(cacheItem.StatementDateTo, StatementDateTo) Then Continue For
                    If Not cacheItem.ClientID Is Nothing AndAlso Not ExactMatch(cacheItem.ClientID, ClientID) Then Continue For
                    If Not cacheItem.ClientInvoiceSummaryID Is Nothing AndAlso Not ExactMatch(cacheItem.ClientInvoiceSummaryID, ClientInvoiceSummaryID) Then Continue For
                    If cacheItem.IsNotSent AndAlso cacheItem.IsNotSent <> IsNotSent Then Continue For
                    If cacheItem.IsNotWWAgency AndAlso cacheItem.IsNotWWAgency <> IsNotWWAgency Then Continue For
                    If cacheItem.IsWWAgency AndAlso cacheItem.IsWWAgency <> IsWWAgency Then Continue For
                    ' Cached items always have MasterData set, so the query block below is
                    ' skipped.
                    item = cacheItem
                    Exit For
                End If
            Next

            ' Set up meta data etc if not in the cache or it has expired. If there 
            ' is a need to query the database, do so and cache the result.
            If item.MasterData Is Nothing Then
                ' CacheExists looks items up by this ID.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceSummary)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceSummary)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceSummary)
                ' Create a connection, command, adapter and table that we can then use to 
                ' retrieve the relevant objects from the RENNONOR DB, if valid.
                Dim conn = New Connection
                Dim cmd As SqlCommand
                Dim adapter = New SqlDataAdapter
                Dim table = New DataTable
                Dim startTicks = Date.Now.Ticks
                ' Tidy up any parameter
                item.Parameters = item.SQLParameters

                ' Failures are recorded on the item through Finalise rather than thrown. The
                ' caller reads Success.
                Try

                    ' Show hour glass cursor in the UI.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Open the source database.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' Create a command which will call the relevant stored procedure with
                    ' any relevant parameters.
                    cmd = New SqlCommand
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' SqlCommand reads this as seconds, and zero means no limit.
                        .CommandTimeout = item.QueryTimeout
                        .CommandText = item.ProcName
                    End With

                    ' Add the parameters required for the stored procedure called above. If a parameter 
                    ' is Null, the default parameter value will be used in each case so no need to test for that.
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                    ' Get the data.
                    adapter.SelectCommand = cmd
                    ' This suspends notifications, index upkeep and constraints while Fill runs.
                    ' EndLoadData restores them and checks the constraints.
                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()

                    ' Does the number of rows returned exceed the MaxRows for this
                    ' object? If so the source data will need to be truncated.
                    Dim actualRowCount = table.Rows.Count

                    ' If MaxRows is Nothing, this comparison is not True, so nothing is truncated.
                    ' For example, 1,200 rows with MaxRows 1,000 keep the first 1,000 and set
                    ' IsMaxRows.
                    If actualRowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        table = If(item.MaxRows.Value > 0, table.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable(), table.Clone())
                    End If

                    ' Set the master data for the last fetch.
                    item.MasterData = table

                    ' Cache the item.
                    CacheItemList.Add(item)

                    ' Finalise the item's values and raise an event to show how successful the method was.
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' A failed fetch never reaches CacheItemList.Add, so nothing is cached and the
                    ' next call queries again.
                    item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    ' Exceptions other than SqlException go in the slot before the SQL one.
                    item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Close the connection.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' Return if not succesful.
                If Not item.Success Then Return item
            End If

            ' Are we applying LINQ filtering altering the data that this method returns i.e.
            ' beyond the remit of the method parameters?
            If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            ' Ok, return data.
            Return item.ApplyLinq(ClientID, ClientInvoiceSummaryID, IsNotSent, IsNotWWAgency, IsWWAgency)

        Finally
            ' Hide hour glass cursor.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
