Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis

Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.VoucherNo_List
''' <summary>
''' Caches usp_GetVoucherNo_List results. A broader cached result can serve a narrower request,
''' which ApplyLinq then filters.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "VoucherNo_List"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(i As CacheItem) i.CacheItemID = id).Any()
    End Get
  End Property


  ''' <summary>
  ''' Same as usp_GetVoucherNo_List
  ''' </summary>
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ClientID As Integer? = Nothing, Optional HasValueRemaining As Boolean = False, Optional IsDispatched As Boolean = False, Optional VoucherNo As Integer? = Nothing, Optional WooCommerceVoucherNo As String = Nothing) As CacheItem
    Dim item = New CacheItem(ClientID, HasValueRemaining, IsDispatched, VoucherNo, WooCommerceVoucherNo)
    item.ProcName = "usp_GetVoucherNo_List"
    item.RootName = "VoucherNo_List"
    item.RootDisplayName = "VoucherNo_List"


    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now
    Try
      '  Remove cache items that have expired and find the cache item which matches requirements
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      '  Start with the newest cache item and find the first cache item that matches requirements
      For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)
        ' A truncated item may lack rows a narrower request needs, so every filter must match
        ' exactly.
        If ci.IsMaxRows Then
          If GeneralHelpers.ExactMatch(ci.ClientID, ClientID) AndAlso
              GeneralHelpers.ExactMatch(ci.HasValueRemaining, HasValueRemaining) AndAlso
              GeneralHelpers.ExactMatch(ci.IsDispatched, IsDispatched) AndAlso
              GeneralHelpers.ExactMatch(ci.VoucherNo, VoucherNo) AndAlso
              GeneralHelpers.ExactMatch(ci.WooCommerceVoucherNo, WooCommerceVoucherNo) Then
            '  This cache item has reached Max Rows and the request matches, use this cache item
            item = ci

            Exit For

          End If
        Else
          ' A cached item fetched with no ClientID covers any requested ClientID.
          If ci.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(ci.ClientID, ClientID) Then
            '  This mastercache item does not match what was requested, skip it
            Continue For
          End If

          ' A cached False covers both True and False requests; only a cached True requires the
          ' same value.
          If ci.HasValueRemaining AndAlso Not ci.HasValueRemaining = HasValueRemaining Then
            '  This mastercache item does not match what was requested, skip it
            Continue For
          End If

          ' Same rule as HasValueRemaining: only a cached True must match.
          If ci.IsDispatched AndAlso Not ci.IsDispatched = IsDispatched Then
            '  This mastercache item does not match what was requested, skip it
            Continue For
          End If

          ' A cached item with no VoucherNo covers any requested VoucherNo.
          If ci.VoucherNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(ci.VoucherNo, VoucherNo) Then
            '  This mastercache item does not match what was requested, skip it
            Continue For

          End If

          ' Must always be equal because it is not passed to ApplyLinq. VB's = treats Nothing and
          ' an empty string as equal.
          If Not ci.WooCommerceVoucherNo = WooCommerceVoucherNo Then
            Continue For
          End If

          '  This master has not exceeded Max rows and matches everything requested, use it.

          item = ci
          Exit For

        End If
      Next

      If item.MasterData Is Nothing Then
        '  Unique cacheitemid
        item.CacheItemID = Date.Now.Ticks

        ' All three settings are read with the same key.
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVoucherNo_List)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVoucherNo_List)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVoucherNo_List)

        '  setup data adapter
        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = Date.Now.Ticks

        item.Parameters = item.SQLParameters
        Try   'These two catch statements are purely to make it easier when debugging.
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' Throwing sends a connection failure through the general catch, so Finalise reports it.
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          adapter.SelectCommand = cmd

          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          Dim rows = dt.Rows.Count
          ' With MaxRows 500 and 730 rows returned, the first 500 are kept and IsMaxRows is set.
          If rows > item.MaxRows Then
            '  exceeded maxrows so set maxrows flag and prune dt
            item.IsMaxRows = True
            dt = If(item.MaxRows > 0, dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable(), dt.Clone())

          End If

          item.MasterData = dt
          ' Added only after a successful fill, so failed calls are never cached.
          CacheItemList.Add(item)

          item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException
          item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception
          item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()
          adapter.Dispose()

        End Try

        If item.Success = False Then
          '  Problem getting data
          Return item

        End If

      End If

      ' Runs for cache hits as well as fresh fetches.
      If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

      ' The request's own filters are applied here because the item picked may have been fetched
      ' with broader ones.
      Return item.ApplyLinq(ClientID, HasValueRemaining, IsDispatched, VoucherNo)

    Finally
      ' Runs on every return, including cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function


End Class


End Namespace
