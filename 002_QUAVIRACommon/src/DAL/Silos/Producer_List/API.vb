' Serves producer lists from an in-memory cache and runs usp_GetProducer_List only when the cache
' cannot answer. Get first purges expired items, then looks for a cached item whose search text
' and active flag fit the request. If none fits, it loads the table, trims it to MaxRows and
' caches it. Each successful path ends in ApplyLinq, which returns a filtered copy instead of the
' cached item. The cache list is shared by all calls on one API instance, and the RENNONOR
' callbacks let a UI show loading and MaxRows state.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Producer_List
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe bag of loaded items. Items enter only after MasterData is set, and they leave
    ''' only through the purge in Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Producer_List"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs come
    ''' from DateTime.Now.Ticks at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False) As CacheItem
      Dim oCacheItem = New CacheItem(DBSearchText, IsActive)
      oCacheItem.ProcName = "usp_GetProducer_List"
      oCacheItem.RootName = "Producer_List"
      oCacheItem.RootDisplayName = "Producer_List"
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' Take each item once and put back only those that have not expired.
        Dim PurgeNow As DateTime = DateTime.Now
        ' The loop bound is the count read at the start, so re-added items are not taken again; a
        ' failed TryTake means another caller emptied the bag first.
        For i As Integer = 1 To CacheItemList.Count
          Dim oCacheItemRemovingItem As CacheItem = Nothing
          If Not CacheItemList.TryTake(oCacheItemRemovingItem) Then Exit For
          If oCacheItemRemovingItem.ExpiryDateTime > PurgeNow Then CacheItemList.Add(oCacheItemRemovingItem)
        Next

        ' The item with the latest expiry is tried first. A truncated item is reused only on an
        ' ExactMatch of both keys, because its rows were cut at MaxRows and may lack what another
        ' search needs.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
              oCacheItem = item
              Exit For
            End If
          Else
            If item.DBSearchText <> DBSearchText Then Continue For
            ' An item loaded with IsActive False can serve either request, because ApplyLinq can
            ' narrow it to active rows; an item loaded with True serves only True.
            If item.IsActive AndAlso Not item.IsActive = IsActive Then Continue For
            oCacheItem = item
            Exit For
          End If
        Next

        ' MasterData that is still Nothing means no cached item matched, since cached items always
        ' get MasterData before they are added.
        If oCacheItem.MasterData Is Nothing Then
          oCacheItem.CacheItemID = DateTime.Now.Ticks
          oCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProducer_List)
          oCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProducer_List)
          oCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProducer_List)

          Dim conn As New Connection()
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim oDT As New DataTable
          Dim cmd As SqlClient.SqlCommand
          Dim startTicks As Long = DateTime.Now.Ticks

          oCacheItem.Parameters = oCacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlClient.SqlCommand
            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = oCacheItem.QueryTimeout
              .CommandText = oCacheItem.ProcName
              .Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
            End With

            adapter.SelectCommand = cmd
            oDT.BeginLoadData()
            adapter.Fill(oDT)
            oDT.EndLoadData()

            Dim RowCount As Integer = oDT.Rows.Count
            ' Example: with MaxRows 500 and 650 rows, the first 500 rows are kept and IsMaxRows is
            ' set; with MaxRows 0, the result is an empty table with the same columns. A Nothing
            ' MaxRows makes the test False, so nothing is trimmed.
            If RowCount > oCacheItem.MaxRows Then
              oCacheItem.IsMaxRows = True
              oDT = If(oCacheItem.MaxRows.Value > 0, oDT.AsEnumerable.Take(oCacheItem.MaxRows.Value).CopyToDataTable, oDT.Clone())
            End If

            oCacheItem.MasterData = oDT  'master data has the full list of items

            CacheItemList.Add(oCacheItem)
            oCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlClient.SqlException
            oCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

          Catch ex As Exception
            oCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' A failed load returns here as it is, skipping ApplyLinq and the MaxRows callback.
          If oCacheItem.Success = False Then Return oCacheItem
        End If

        ' Always apply Linq as if the CacheItem exists as the request might have different parameters - so apply Linq maybe "new" for existing
        If oCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem) ' This event enables the UI to display a MaxRows message if required
        Return oCacheItem.ApplyLinq(IsActive)

      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class
End Namespace
