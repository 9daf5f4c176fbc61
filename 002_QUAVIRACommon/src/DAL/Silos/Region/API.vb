' Serves region lookups from an in-memory cache of stored procedure results, going to the server
' only on a miss. Get first removes expired items from the shared blocking collection. It then
' searches the remaining items, latest expiry first, for one that can answer the request. On a
' miss it loads the table, trims it to the configured row limit, and caches it. A hit and a fresh
' load both go through ApplyLinq with the ID filters, so a broader cached table can serve a
' narrower request. The constructor fixes the cache name and the credentials that every load uses.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Silos.Region

Namespace DAL.Silos.Region

  Partial Public Class API

#Region " - Cache Repository - "
    ''' <summary>
    ''' Default indexer; true if any cached item has this ID, found by scanning the whole
    ''' collection.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
      Get
        Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count) > 0
      End Get
    End Property
    ''' <summary>
    ''' Rotated in place by the expiry pass in Get and appended to after each successful server
    ''' load.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
#End Region

#Region " - Construction - "
    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
      CacheName = "Region"
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' Returns a cached or freshly loaded item narrowed by ApplyLinq; if a load fails, the
    ''' unfiltered item is returned with the failure recorded on it.
    ''' </summary>
    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, _
                          Optional ByVal ParentRegionID As Nullable(Of Int32) = Nothing, _
                          Optional ByVal RegionID As Nullable(Of Int32) = Nothing, _
                          Optional ByVal ContinentRegionID As Nullable(Of Int32) = Nothing, _
                          Optional ByVal CountryRegionID As Nullable(Of Int32) = Nothing, _
                          Optional ByVal RegionRegionID As Nullable(Of Int32) = Nothing, _
                          Optional ByVal SubRegionRegionID As Nullable(Of Int32) = Nothing) _
                      As CacheItem
      ' Stands for the request; it is replaced by a matching cached item on a hit, and is itself
      ' cached only after a successful load.
      Dim selectedItem As New CacheItem(DBSearchText, ParentRegionID, RegionID, ContinentRegionID, CountryRegionID, RegionRegionID, SubRegionRegionID)
      selectedItem.ProcName = "usp_GetRegion"
      selectedItem.RootName = "Region"
      selectedItem.RootDisplayName = "Region"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

#Region " - Cache Expiry - "
        'remove expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' If another caller emptied the collection, TryTake returns False and AndAlso skips the
          ' expiry check on Nothing.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
#End Region

#Region " - Get from cache list - "
        'check list cache
        For Each item In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
          'the selecteditem is always the orig reqest, therefore matches on cached items (reversed)
          If item.IsMaxRows Then
            'either would do, as both are max rows onwards
            If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso _
               GeneralHelpers.ExactMatch(item.ParentRegionID, ParentRegionID) AndAlso _
               GeneralHelpers.ExactMatch(item.RegionID, RegionID) AndAlso _
               GeneralHelpers.ExactMatch(item.ContinentRegionID, ContinentRegionID) AndAlso _
               GeneralHelpers.ExactMatch(item.CountryRegionID, CountryRegionID) AndAlso _
               GeneralHelpers.ExactMatch(item.RegionRegionID, RegionRegionID) AndAlso _
               GeneralHelpers.ExactMatch(item.SubRegionRegionID, SubRegionRegionID) Then
              'the selected request will be less specific (i.e. the full selection IF masterView is called first)
              selectedItem = item
              Exit For
            End If
          Else
#Region " - Filtered cache item - "
            'non IsMaxRows
            If item.DBSearchText <> DBSearchText Then Continue For
            ' An ID filter absent on the cached item means it holds all values, so any requested
            ' value passes; a set filter must match. For example, an item cached with only
            ' CountryRegionID 5 serves a request for country 5 and RegionID 9, but not one for
            ' country 6.
            If item.ParentRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ParentRegionID, ParentRegionID) Then Continue For
            If item.RegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.RegionID, RegionID) Then Continue For
            If item.ContinentRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ContinentRegionID, ContinentRegionID) Then Continue For
            If item.CountryRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.CountryRegionID, CountryRegionID) Then Continue For
            If item.RegionRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.RegionRegionID, RegionRegionID) Then Continue For
            If item.SubRegionRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.SubRegionRegionID, SubRegionRegionID) Then Continue For
            'the selected request will be less specific (i.e. the full selection IF masterView is called first)
            selectedItem = item
            Exit For
#End Region
          End If
        Next
#End Region

#Region " - Get fresh data from server - "
        'if no cache then get from server
        If selectedItem.MasterData Is Nothing Then
          ' Tick count used as the ID that CacheExists looks up.
          selectedItem.CacheItemID = Date.Now.Ticks
          selectedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRegion)
          selectedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRegion)
          selectedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRegion)

          'procedure can run
          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dtDB As New DataTable
          Dim startTicks As Int64 = Date.Now.Ticks

          'set parameters
          selectedItem.Parameters = selectedItem.SQLParameters

          Try
            ' The hourglass is shown only on the server path, but the outer Finally hides it on
            ' every path.
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            'setup DB command
            cmd = New Sqlclient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = selectedItem.QueryTimeout, .CommandText = selectedItem.ProcName}
            cmd.Parameters.AddRange(selectedItem.SQLParameters.ToArray)

            'setup DB adapter
            adapter.SelectCommand() = cmd

            'load datatable
            dtDB.BeginLoadData()
            adapter.Fill(dtDB)
            dtDB.EndLoadData()

            'trim table of max return rows
            Dim rowCount As Int32 = dtDB.Rows.Count
            ' For example, MaxRows 500 and 620 rows fetched keeps the first 500 and flags the
            ' item; CopyToDataTable throws on an empty sequence, so a MaxRows of 0 with any rows
            ' ends in the general Catch.
            If rowCount > selectedItem.MaxRows Then
              selectedItem.IsMaxRows = True
              dtDB = (From item In dtDB Take selectedItem.MaxRows).CopyToDataTable
            End If

            'make cache item
            selectedItem.MasterData = dtDB
            ' Reached only after a successful fill, so failed loads are never cached.
            CacheItemList.Add(selectedItem)

            'finalise the result
            selectedItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlClient.SqlException
            'finalise the result
            selectedItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            'finalise the result
            selectedItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            'tidy connections/data
            If Not conn Is Nothing Then conn.CloseConn()
            conn.Dispose()

            adapter.Dispose()
          End Try

          ' A failed load returns here without ApplyLinq or the max-rows notification.
          If selectedItem.Success = False Then
            Return selectedItem
          End If
        End If
#End Region

        ' Raised for cache hits as well as fresh loads whenever the chosen item was truncated.
        If selectedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(selectedItem)

        ' The search text is not passed here; it only takes part in cache matching and the server
        ' request.
        Return selectedItem.ApplyLinq(ParentRegionID, RegionID, ContinentRegionID, CountryRegionID, RegionRegionID, SubRegionRegionID)
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
  End Class
End Namespace
