' Get returns SalesOrderCreditLine rows for any mix of the four optional filters, using cached
' results where it can and running usp_GetSalesOrderCreditLine otherwise. It first drops expired
' entries from CacheItemList, then looks through the rest, freshest expiry first, for one that can
' answer the request. If none fits, it queries the database, trims the rows to MaxRows and adds
' the new item to the list. Either path ends with ApplyLinq narrowing the cached rows to the
' request. CacheExists in the same class reads the same list by CacheItemID.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderCreditLine

Partial Public Class API

#Region " Get "

  Public Function [Get](
          Optional ClientInvoiceSummaryID As Integer? = Nothing,
          Optional CreditTypeID As Integer? = Nothing,
          Optional SalesOrderCreditLineID As Integer? = Nothing,
          Optional SalesOrderID As Integer? = Nothing) As CacheItem

    Dim cacheItem As New CacheItem(ClientInvoiceSummaryID, CreditTypeID, SalesOrderCreditLineID, SalesOrderID) With {
      .ProcName = "usp_GetSalesOrderCreditLine",
      .RootName = "SalesOrderCreditLine",
      .RootDisplayName = "SalesOrderCreditLine"
    }
    Dim webUserName As String = Nothing

    ' This is set on every call, including calls answered from cache.
    RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' Remove any expired cache
      For i As Integer = 1 To Me.CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
      Next

      ' Use freshest cache that satisfies request
      For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' A truncated item lacks some of its rows, so it can serve only the identical filter set.
        ' For example, an item cut at SalesOrderID=5 cannot answer SalesOrderID=5 with
        ' CreditTypeID=2, because the matching rows may have been cut.
        If item.IsMaxRows Then
          If (
            GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) AndAlso
            GeneralHelpers.ExactMatch(item.CreditTypeID, CreditTypeID) AndAlso
            GeneralHelpers.ExactMatch(item.SalesOrderCreditLineID, SalesOrderCreditLineID) AndAlso
            GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then
            ' We have exact match, don't look any further
            cacheItem = item
            Exit For
          Else
            Continue For
          End If
        End If
        ' A complete item fits when every filter it was queried with matches the request. A null
        ' filter means it holds all values, and ApplyLinq narrows them later. For example, an item
        ' with only SalesOrderID=5 serves SalesOrderID=5 with CreditTypeID=2, but an item with
        ' CreditTypeID=3 does not.
        If _
          (item.ClientInvoiceSummaryID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID)) OrElse
          (item.CreditTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.CreditTypeID, CreditTypeID)) OrElse
          (item.SalesOrderCreditLineID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderCreditLineID, SalesOrderCreditLineID)) OrElse
          (item.SalesOrderID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then
          Continue For
        End If
        ' We found a cache item that satisfies the request and has a later expiry that whatever we have so far
        cacheItem = item
        Exit For
      Next

      ' Cached items get MasterData before they are added, so Nothing here means the new item
      ' built above was kept.
      If cacheItem.MasterData Is Nothing Then

        ' We need to execute the DB proc

        cacheItem.CacheItemID = DateTime.Now.Ticks
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(141)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(141)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(141)

        Dim conn As New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks = Date.Now.Ticks

        cacheItem.Parameters = cacheItem.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          cmd = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = cacheItem.QueryTimeout,
            .CommandText = cacheItem.ProcName
          }
          cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

          adapter.SelectCommand = cmd
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          Dim numRows As Integer = dt.Rows.Count
          ' For example, with MaxRows 500 and 730 rows returned, the first 500 are kept and the
          ' item is flagged. A MaxRows of 0 or less keeps only the schema, because CopyToDataTable
          ' throws on an empty sequence.
          If numRows > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
          End If
          cacheItem.MasterData = dt
          ' Only results that reach this point enter the cache; failures are recorded on the item
          ' but never added.
          Me.CacheItemList.Add(cacheItem)

          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, Nothing)

        Catch sqlEx As SqlClient.SqlException
          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, Nothing)

        Catch ex As Exception
          cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, Nothing)

        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed item is returned unfiltered.
        If Not cacheItem.Success Then
          Return cacheItem
        End If

      End If

      ' This fires for truncated results from either the cache or the database.
      If cacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
      End If

      Return cacheItem.ApplyLinq(
        ClientInvoiceSummaryID:=ClientInvoiceSummaryID,
        CreditTypeID:=CreditTypeID,
        SalesOrderCreditLineID:=SalesOrderCreditLineID,
        SalesOrderID:=SalesOrderID)

    Finally
      ' This runs on every call, even cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class

End Namespace
