' Serves purchase order status rows through an in-memory cache keyed by IsUserOption, with the
' same flush, lookup and load steps as the purchase order reader. Expired items are dropped first
' and the newest usable item is reused; otherwise usp_GetPurchaseOrderStatus is run, trimmed to
' MaxRows and cached. Each successful result goes through CacheItem.ApplyLinq, which returns a new
' item filtered for the requested IsUserOption instead of the cached one.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.PurchaseOrderStatus

Public Class API

#Region " Internals "

  Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

  ' Cache retained in list
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "PurchaseOrderStatus"

  Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return (From t In CacheItemList Where t.CacheItemID = id).Any()
    End Get
  End Property

#End Region

  Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' A Boolean optional that defaults to Nothing means False when the caller leaves it out.
  ''' </summary>
  Public Function [Get](Optional IsUserOption As Boolean = Nothing) As CacheItem

    Dim ci As New CacheItem(IsUserOption)
    ci.ProcName = "usp_GetPurchaseOrderStatus"
    ci.RootName = "PurchaseOrderStatus"
    ci.RootDisplayName = "PurchaseOrderStatus"

    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      For flushIndex As Integer = 1 To CacheItemList.Count
        Dim itemToFlush As CacheItem = Nothing
        ' Stops early if the list ran dry between reading Count and TryTake; otherwise each item
        ' still before its expiry is added back.
        If Not CacheItemList.TryTake(itemToFlush) Then Exit For
        If itemToFlush.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToFlush)
      Next

      '-----------------------------------------------------------
      ' Get the latest item which found and not expired
      '-----------------------------------------------------------
      '
      For Each c In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

        ' A truncated set may lack rows another key needs, so it is reused only when ExactMatch
        ' holds for IsUserOption.
        If c.IsMaxRows Then
          If ExactMatch(c.IsUserOption, IsUserOption) Then
            ci = c
            Exit For
          End If
        Else
          Dim isRelevantCacheItem As Boolean = True
          ' An item loaded with IsUserOption False serves any request: a True request reuses it,
          ' and ApplyLinq then keeps only rows whose ISUSEROPTION column is true. An item loaded
          ' with True serves only True requests.
          If c.IsUserOption AndAlso c.IsUserOption <> IsUserOption Then isRelevantCacheItem = False

          If isRelevantCacheItem Then
            ci = c
            Exit For
          End If
        End If

      Next

      '-----------------------------------------------------------
      ' If existing item is valid, use it,
      '  Otherwise, create the data item in the cache ...
      '-----------------------------------------------------------
      '
      If ci.MasterData Is Nothing Then

        ci.CacheItemID = DateTime.Now.Ticks
        ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderStatus)
        ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderStatus)
        ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderStatus)

        Dim conn As New DAL.Framework.Connection, cmd As Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter, dt As New Data.DataTable
        Dim startTicks As Int64 = DateTime.Now.Ticks

        ci.Parameters = ci.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New Data.SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = ci.QueryTimeout,
            .CommandText = ci.ProcName}
          cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          If dt.Rows.Count > ci.MaxRows Then
            ci.IsMaxRows = True
            dt = (From t As Data.DataRow In dt Take ci.MaxRows.Value).CopyToDataTable
          End If

          ci.MasterData = dt
          CacheItemList.Add(ci)

          '-----------------------------------------------------------
          ' Do NOT add the user option data to the cache
          '-----------------------------------------------------------
          '
          ci.Finalise(webUserName, startTicks)

        Catch sqlEx As Data.SqlClient.SqlException
          ci.Finalise(webUserName, startTicks, sqlException:=sqlEx)

        Catch ex As Exception
          ci.Finalise(webUserName, startTicks, exception:=ex)

        Finally
          conn?.CloseConn()
          conn.Dispose()
          da.Dispose()

        End Try

        ' On failure the unfiltered item is returned without going through ApplyLinq.
        If Not ci.Success Then Return ci

      End If


      '---------------------------------------------------------------------------------------
      ' Alert handlers to MaxRows (currently used by default command form to display warning)
      '---------------------------------------------------------------------------------------
      '
      If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

      ' Hands back a new item with its own table, so callers never hold the cached table. When no
      ' rows pass the filter, the result keeps the columns but has zero rows.
      Return ci.ApplyLinq(IsUserOption)

    Finally

      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

End Class

End Namespace
