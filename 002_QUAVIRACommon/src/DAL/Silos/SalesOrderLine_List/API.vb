' Serves sales order line lists through a per-instance cache in front of a stored procedure. Get
' first drops expired entries from CacheItemList, then searches the remaining entries, newest
' expiry first, for one whose data covers the request. Only when none matches does it run the
' procedure, trim the result to the configured row limit and add the new entry to the list. Either
' way the chosen entry goes through ApplyLinq, which returns a new CacheItem with only the
' requested rows. The hide-hourglass callback runs on every exit, and CacheExists lets callers
' look entries up by CacheItemID.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.SalesOrderLine_List
Public Class API

    ''' <summary>
    ''' Used only to open the database connection when Get finds no usable cache entry.
    ''' </summary>
    ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. Within this class, entries are added only after a
    ''' load has set MasterData, and they are removed only by Get's expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_List"


    ''' <summary>
    ''' Default indexer, so api(id) tests for an entry with that CacheItemID, which is the tick
    ''' count stamped when the entry was loaded.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="appDbCredentials">Application database credentials</param>
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Read data from cache and/or database if not cached
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing,
                         Optional ClientInvoiceSummaryID As Integer? = Nothing,
                         Optional DeliveryLocationID As Integer? = Nothing,
                         Optional DispatchLocationID As Integer? = Nothing,
                         Optional HasItemQty As Boolean = False,
                         Optional IsDispatchCheckOut As Boolean = False,
                         Optional SalesOrderID As Integer? = Nothing,
                         Optional SalesOrderNo As Integer? = Nothing,
                         Optional FilterSaleLocationID As Integer? = Nothing) As CacheItem

        ' Starts as an empty request item. It is either replaced by a matching cached entry or
        ' filled from the database below, and a MasterData that is still Nothing is what marks a
        ' cache miss.
        Dim cacheItem As New CacheItem(
                         ClientID,
                         ClientInvoiceSummaryID,
                         DeliveryLocationID,
                         DispatchLocationID,
                         HasItemQty,
                         IsDispatchCheckOut,
                         SalesOrderID,
                         SalesOrderNo,
                         FilterSaleLocationID)

        cacheItem.ProcName = "usp_GetSalesOrderLine_List"
        cacheItem.RootName = "SalesOrderLine_List"
        cacheItem.RootDisplayName = "SalesOrderLine_List"
        ' Stays Nothing and is handed unchanged to every Finalise call below.
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            'Remove any expired items from the collection
            ' An entry counts as expired once its ExpiryDateTime is at or before now.
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is the count taken once at the start, so each entry is taken out
                ' once and put back only while unexpired. If TryTake returns False, taken stays
                ' Nothing and nothing is re-added.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Look for the latest unexpired cache item
            For Each item In From item1 In CacheItemList Order By item1.ExpiryDateTime Descending
                ' A truncated entry does not hold every row its filters allow, so it is reused
                ' only when all nine request values pass ExactMatch against its own.
                If item.IsMaxRows Then 'Return a cacheitem without filtering
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                  GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) AndAlso
                  GeneralHelpers.ExactMatch(item.DeliveryLocationID, DeliveryLocationID) AndAlso
                  GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) AndAlso
                  GeneralHelpers.ExactMatch(item.HasItemQty, HasItemQty) AndAlso
                  GeneralHelpers.ExactMatch(item.IsDispatchCheckOut, IsDispatchCheckOut) AndAlso
                  GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso
                  GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) AndAlso
                  GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' A complete entry can serve a narrower request. A filter the entry left
                    ' Nothing is not checked here, and ApplyLinq narrows the rows afterwards.
                    ' Example: an entry with ClientID Nothing accepts a request for ClientID 3,
                    ' and ApplyLinq then keeps only client 3 rows.
                    If item.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If

                    If item.ClientInvoiceSummaryID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) Then
                        Continue For
                    End If

                    If item.DeliveryLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.DeliveryLocationID, DeliveryLocationID) Then
                        Continue For
                    End If

                    If item.DispatchLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.DispatchLocationID, DispatchLocationID) Then
                        Continue For
                    End If

                    ' For the two flags only a True in the entry is checked. An entry loaded with
                    ' False matches either request value, and a True request is then applied by
                    ' ApplyLinq.
                    If item.HasItemQty AndAlso item.HasItemQty <> HasItemQty Then
                        Continue For
                    End If

                    If item.IsDispatchCheckOut AndAlso item.IsDispatchCheckOut <> IsDispatchCheckOut Then
                        Continue For
                    End If

                    If item.SalesOrderID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        Continue For
                    End If

                    If item.SalesOrderNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) Then
                        Continue For
                    End If

                    ' Checked even when the entry's value is Nothing, because ApplyLinq copies
                    ' FilterSaleLocationID from the entry and never filters rows on it.
                    If Not GeneralHelpers.ExactMatch(item.FilterSaleLocationID, FilterSaleLocationID) Then
                        Continue For
                    End If

                    cacheItem = item
                    Exit For
                End If
            Next

            ' Entries enter CacheItemList only after MasterData is set, so Nothing here means no
            ' cached entry matched and the database must be queried.
            If cacheItem.MasterData Is Nothing Then

                ' The load time in ticks becomes the ID that CacheExists looks up.
                cacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row limit are read per stored procedure before the
                ' query runs.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_List)

                'Use data adapter to load data
                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                ' The load start time is handed to Finalise on success and failure alike.
                Dim startTicks As Long = DateTime.Now.Ticks

                'Add all params
                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke                   'show hour glass
                    ' A failed open is turned into an exception so the general Catch below records
                    ' it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If


                    'Populte the data table
                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = cacheItem.QueryTimeout
                    cmd.CommandText = cacheItem.ProcName
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = cmd
                    ' BeginLoadData turns off notifications, index upkeep and constraint checks
                    ' while Fill adds rows, and EndLoadData checks the constraints once at the
                    ' end.
                    dt.BeginLoadData()
                    sqlDataAdapter.Fill(dt)
                    dt.EndLoadData()

                    'Check MaxRows
                    Dim rowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' the entry is flagged. A MaxRows of 0 or less yields an empty table with the
                    ' same columns, since CopyToDataTable fails on an empty sequence.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If

                    'Populate the data table
                    cacheItem.MasterData = dt

                    'Add to cache sollection
                    Me.CacheItemList.Add(cacheItem)

                    ' The entry is already cached when Finalise runs here. If the query or fill
                    ' throws, the entry is never added, and the Catch blocks record the error
                    ' through Finalise instead.
                    cacheItem.Finalise(webUserName, startTicks)

                Catch ex As SqlClient.SqlException
                    ' SQL errors go in the fifth argument and other errors in the fourth, keeping
                    ' the two kinds apart for Finalise.
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)

                Catch ex As Exception
                    cacheItem.Finalise(webUserName, startTicks, Nothing, ex)

                Finally
                    ' Runs whether or not the load succeeded, so the connection and adapter are
                    ' released on every path.
                    conn?.CloseConn()
                    conn.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' Success comes from the base CacheItem. A failed load returns the unfiltered
                ' request item, whose MasterData may still be Nothing, without calling ApplyLinq.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If

            End If

            ' Raised for cache hits and fresh loads alike whenever the chosen entry was truncated,
            ' and it receives the cached entry rather than the filtered result.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            ' FilterSaleLocationID is not passed, so ApplyLinq keeps the entry's own value, which
            ' has already matched the request above.
            Return cacheItem.ApplyLinq(ClientID,
                         ClientInvoiceSummaryID,
                         DeliveryLocationID,
                         DispatchLocationID,
                         HasItemQty,
                         IsDispatchCheckOut,
                         SalesOrderID,
                         SalesOrderNo)

        Finally
            ' Runs on every exit from Get, including cache hits where ShowDALHourGlass was never
            ' invoked and the early failure return.
            RENNONOR.HideDALHourGlass?.Invoke                        'hide hour glass
        End Try


    End Function


End Class
End Namespace
