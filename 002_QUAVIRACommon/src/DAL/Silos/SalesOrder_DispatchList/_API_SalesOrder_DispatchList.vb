' Serves the sales-order dispatch list from an in-memory cache held by each instance, and calls
' the stored procedure usp_GetSalesOrder_DispatchList only when no cached result can cover the
' request. Get first drops expired entries. It then looks for a cached entry whose filters match
' the request exactly or, if that entry was not cut off at the row limit, one fetched with a
' broader filter set. On a miss it loads the rows through SqlClient, using a timeout, expiry and
' row limit read from DataLayer, caps the table and caches the item. Every successful result goes
' through ApplyLinq with the five filters that the cache match may leave open.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SalesOrder_DispatchList
  Public Class API

#Region "Construction"

    ''' <summary>
    ''' Supplies the server, database and login for every database fetch that Get makes; it is set
    ''' once, at construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Caching"

    ''' <summary>
    ''' Shared by every Get call on this instance; in this class, entries are added only after their
    ''' table is filled and are removed only by the expiry sweep in Get.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrder_DispatchList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#Region "Implementation"

    Public Function [Get](
               Optional ScheduledFromDate As Date? = Nothing,
               Optional ScheduledToDate As Date? = Nothing,
               Optional ClientID As Integer? = Nothing,
               Optional DeliveryLocationID As Integer? = Nothing,
               Optional DispatchLocationID As Integer? = Nothing,
               Optional IsDispatchCheckout As Boolean = False,
               Optional SalesOrderNo As Integer? = Nothing,
               Optional FilterSaleLocationID As Integer? = Nothing,
               Optional DeliveryMethodID As Integer? = Nothing
               ) As CacheItem

      Dim item As New CacheItem(
                  ScheduledFromDate,
                  ScheduledToDate,
                  ClientID,
                  DeliveryLocationID,
                  DispatchLocationID,
                  IsDispatchCheckout,
                  SalesOrderNo,
                  FilterSaleLocationID,
                  DeliveryMethodID)
      item.ProcName = "usp_GetSalesOrder_DispatchList"
      item.RootName = "SalesOrder_DispatchList"
      item.RootDisplayName = "SalesOrder_DispatchList"

      Dim webUserName As String = Nothing
      LastActivityDateTime = Date.Now
      Try
        'Remove expired cache
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'Look for Master Items from Cache before request from server
        For Each cachedItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          ' A truncated entry may lack rows the request needs, so it is reused only when all nine
          ' filters are identical.
          If cachedItem.IsMaxRows Then
            If cachedItem.ScheduledFromDate.ExactMatch(ScheduledFromDate) AndAlso
               cachedItem.ScheduledToDate.ExactMatch(ScheduledToDate) AndAlso
               cachedItem.ClientID.ExactMatch(ClientID) AndAlso
               cachedItem.DeliveryLocationID.ExactMatch(DeliveryLocationID) AndAlso
               cachedItem.DispatchLocationID.ExactMatch(DispatchLocationID) AndAlso
               cachedItem.IsDispatchCheckout.ExactMatch(IsDispatchCheckout) AndAlso
               cachedItem.SalesOrderNo.ExactMatch(SalesOrderNo) AndAlso
               cachedItem.FilterSaleLocationID.ExactMatch(FilterSaleLocationID) AndAlso
               cachedItem.DeliveryMethodID.ExactMatch(DeliveryMethodID) Then
              item = cachedItem
              Exit For
            End If
          Else
            ' The two dates, DispatchLocationID and FilterSaleLocationID are not passed to
            ' ApplyLinq, so they must match exactly.
            If cachedItem.ScheduledFromDate.ExactMatch(ScheduledFromDate) Then
              If cachedItem.ScheduledToDate.ExactMatch(ScheduledToDate) Then

                ' A cached ClientID of Nothing means the entry was fetched for every client, so it
                ' can serve a narrower request; DeliveryLocationID, SalesOrderNo and
                ' DeliveryMethodID follow the same rule. For example, cached Nothing with 42
                ' requested is kept, but cached 7 with 42 requested is skipped.
                If cachedItem.ClientID IsNot Nothing AndAlso
                 Not cachedItem.ClientID.ExactMatch(ClientID) Then
                  Continue For
                End If
                If cachedItem.DeliveryLocationID IsNot Nothing AndAlso
                 Not cachedItem.DeliveryLocationID.ExactMatch(DeliveryLocationID) Then
                  Continue For
                End If

                If cachedItem.DispatchLocationID.ExactMatch(DispatchLocationID) Then

                  ' A cached False covers both requested values, while a cached True serves only a
                  ' request that is also True.
                  If cachedItem.IsDispatchCheckout AndAlso
                     cachedItem.IsDispatchCheckout <> IsDispatchCheckout Then
                    Continue For
                  End If

                  If cachedItem.SalesOrderNo IsNot Nothing AndAlso
                   Not cachedItem.SalesOrderNo.ExactMatch(SalesOrderNo) Then
                    Continue For
                  End If

                  If cachedItem.FilterSaleLocationID.ExactMatch(FilterSaleLocationID) Then
                    If cachedItem.DeliveryMethodID IsNot Nothing AndAlso
                     Not cachedItem.DeliveryMethodID.ExactMatch(DeliveryMethodID) Then
                      Continue For
                    End If
                    item = cachedItem
                    Exit For
                  End If

                End If
              End If
            End If
          End If
        Next

        ' Entries enter the cache only after MasterData is set, so Nothing here means no cached
        ' entry was chosen and the new item must be filled from the database.
        If item.MasterData Is Nothing Then

          ' The fetch time in ticks becomes the entry's ID, which CacheExists looks up.
          item.CacheItemID = Date.Now.Ticks
          item.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_DispatchList)
          item.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_DispatchList)
          item.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_DispatchList)

          Dim conn As New Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim resultTable As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          item.Parameters = item.SQLParameters
          Try
            ' The hour-glass is shown only when the database is queried, but the outer Finally
            ' hides it on every call, cache hits included.
            ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand With {
                      .Connection = conn.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = item.QueryTimeout,
                      .CommandText = item.ProcName
                  }

            cmd.Parameters.AddRange(item.SQLParameters.ToArray)
            adapter.SelectCommand = cmd
            resultTable.BeginLoadData()
            adapter.Fill(resultTable)
            resultTable.EndLoadData()

            Dim retrievedRows As Integer = resultTable.Rows.Count
            ' For example, with MaxRows 500 and 730 rows returned, IsMaxRows is set and the first
            ' 500 rows are kept, so later lookups reuse this entry only for identical filters.
            If retrievedRows > item.MaxRows Then
              item.IsMaxRows = True
              resultTable = (From row As DataRow In resultTable.AsEnumerable() Take item.MaxRows).CopyToDataTable()
            End If

            item.MasterData = resultTable
            ' If any earlier step throws, the item is never cached. The exception goes to Finalise
            ' instead of propagating, with SqlException and other exceptions passed in separate
            ' argument positions.
            CacheItemList.Add(item)
            item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch exc As SqlClient.SqlException
            item.Finalise(webUserName, startTicks, Nothing, Nothing, exc, False)
          Catch exc As Exception
            item.Finalise(webUserName, startTicks, Nothing, exc, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed item is returned as it is, skipping the max-rows handler and ApplyLinq.
          If Not item.Success Then
            Return item
          End If

        End If

        If item.IsMaxRows Then
          ' Raised for truncated entries whether they came from the cache or were just fetched.
          HandleDALIsMaxRows?.Invoke(item)
        End If

        ' Passes the five filters that the cache match may leave open, so a broader cached entry
        ' can answer a narrower request.
        Return item.ApplyLinq(ClientID, DeliveryLocationID, IsDispatchCheckout, SalesOrderNo, DeliveryMethodID)
      Finally
        HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
