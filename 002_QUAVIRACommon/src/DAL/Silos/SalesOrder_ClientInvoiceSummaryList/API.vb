' Serves rows from the stored procedure usp_GetSalesOrder_ClientInvoiceSummaryList and keeps them
' in an in-memory cache of CacheItem objects. Get first drops expired items. It then looks, newest
' expiry first, for a cached item whose filters cover the request. If none is found, it queries
' the database with the instance's credentials, caps the row count and caches the result. Whether
' the rows come from the cache or the database, ApplyLinq narrows them to the requested filters.
' Calls to Get share CacheItemList, and the hourglass show and hide callbacks wrap the work.
Imports System.Transactions
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SalesOrder_ClientInvoiceSummaryList

Public Class API

  ''' <summary>
  ''' Set once in the constructor and used only when a connection is opened.
  ''' </summary>
  Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrder_ClientInvoiceSummaryList"

  ''' <summary>
  ''' Being the Default property, it can be read as api(id).
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' HasInvoiceSummary is a plain Boolean, so leaving it out gives False, and an omitted value
  ''' cannot be told apart from an explicit False.
  ''' </summary>
  Public Function [Get](Optional ClientID As Integer? = Nothing, Optional ClientInvoiceSummaryID As Integer? = Nothing, Optional HasInvoiceSummary As Boolean = Nothing, Optional SaleByUID As Integer? = Nothing, Optional SalesOrderNo As Integer? = Nothing) As CacheItem

    Dim currentCacheItem As New CacheItem(ClientID, ClientInvoiceSummaryID, HasInvoiceSummary, SaleByUID, SalesOrderNo)
    currentCacheItem.ProcName = "usp_GetSalesOrder_ClientInvoiceSummaryList"
    currentCacheItem.RootName = "SalesOrder_ClientInvoiceSummaryList"
    currentCacheItem.RootDisplayName = "SalesOrder_ClientInvoiceSummaryList"

    Dim webUserName As String = Nothing

    QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
    Try
      ' remove expired cache items
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' get most recent matching cache item
      For Each item As CacheItem In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
        ' A truncated item holds only the first MaxRows rows, so it is reused only when ExactMatch
        ' accepts all five filters.
        If item.IsMaxRows Then
          If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso _
             QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) AndAlso _
             QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.HasInvoiceSummary, HasInvoiceSummary) AndAlso _
             QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) AndAlso _
             QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) Then

            currentCacheItem = item
            Exit For
          End If

        Else
          ' A complete item loaded without a filter accepts any requested value, and ApplyLinq
          ' narrows it later. Example: an item with no ClientID serves a request for ClientID 7,
          ' while an item loaded for ClientID 8 is skipped.
          If item.ClientID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
          If item.ClientInvoiceSummaryID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) Then Continue For
          ' Only an item loaded with True restricts the match. One loaded with False acts as if
          ' unfiltered.
          If item.HasInvoiceSummary Then
            If Not item.HasInvoiceSummary = HasInvoiceSummary Then Continue For
          End If
          If item.SaleByUID.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SaleByUID, SaleByUID) Then Continue For
          If item.SalesOrderNo.HasValue AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderNo, SalesOrderNo) Then Continue For

          currentCacheItem = item
          Exit For

        End If
      Next

      ' Cached items always have MasterData set before they are added, so Nothing here means no
      ' cache hit.
      If currentCacheItem.MasterData Is Nothing Then
        currentCacheItem.CacheItemID = Date.Now.Ticks
        currentCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryList)
        currentCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryList)
        currentCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryList)

        ' load data from database
        Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim MasterDataTable As New DataTable
        Dim startTicks As Long = Date.Now.Ticks

        currentCacheItem.Parameters = currentCacheItem.SQLParameters

        Try
          QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = currentCacheItem.QueryTimeout,
            .CommandText = currentCacheItem.ProcName
          }
          cmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

          adapter.SelectCommand = cmd
          MasterDataTable.BeginLoadData()
          adapter.Fill(MasterDataTable)
          MasterDataTable.EndLoadData()

          Dim RowCount As Integer = MasterDataTable.Rows.Count
          ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are kept. With
          ' MaxRows 0, Clone keeps the columns but no rows, because CopyToDataTable throws on an
          ' empty sequence. If MaxRows has no value, the comparison gives Nothing and the cap is
          ' skipped.
          If RowCount > currentCacheItem.MaxRows Then
            currentCacheItem.IsMaxRows = True
            MasterDataTable = If(currentCacheItem.MaxRows.Value > 0, MasterDataTable.AsEnumerable.Take(currentCacheItem.MaxRows.Value).CopyToDataTable, MasterDataTable.Clone())
          End If
          currentCacheItem.MasterData = MasterDataTable

          ' The item is added only on this success path, so failed loads are never cached.
          CacheItemList.Add(currentCacheItem)
          currentCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
          currentCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

        Catch ex As Exception
          currentCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()

        End Try

        ' A failed item is returned without ApplyLinq, so callers must check Success.
        If Not currentCacheItem.Success Then
          Return currentCacheItem
        End If
      End If

      If currentCacheItem.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)

      Return currentCacheItem.ApplyLinq(ClientID, ClientInvoiceSummaryID, HasInvoiceSummary, SaleByUID, SalesOrderNo)
    Finally
      ' This runs on every exit, including cache hits, where ShowDALHourGlass was never invoked.
      QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

''' <summary>
''' It declares no members. The shared method that clears the caches lives in the SalesOrder_Cancel
''' class of the same name.
''' </summary>
Public Class CacheExpiry

End Class

End Namespace
