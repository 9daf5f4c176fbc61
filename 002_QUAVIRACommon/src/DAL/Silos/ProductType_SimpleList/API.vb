Imports QUAVIRA.Common.DAL.Framework
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Code
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ProductType_SimpleList

Namespace DAL.Silos.ProductType_SimpleList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  '******** RUNTIME CACHE TABLE ********
  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

  '******** RUNTIME CACHE NAME ********
  Friend Property CacheName As String = "ProductType_SimpleList"

  '******** CHECK RUNTIME CACHE ITEM EXISTS ********
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Indexer form api(id). True when at least one cached item has this ID, so a duplicated ID
      ' also gives True.
      Return (From item In CacheItemList Where item.CacheItemID = id).Any()
    End Get
  End Property

  '******** GET RUNTIME CACHE DATA ********
  Public Function [Get](
  Optional IsNotSelection As Boolean = False) As CacheItem

    ' Starts as an empty request item; it is replaced below by a cached match or filled from the
    ' database.
    Dim cacheItem As New CacheItem(IsNotSelection)

    cacheItem.ProcName = "usp_GetProductType_SimpleList"
    cacheItem.RootName = "ProductType_SimpleList"
    cacheItem.RootDisplayName = "ProductType_SimpleList"

    Dim webUserName As String = Nothing

    'update last activity time to prevent automated log off
    RENNONOR.LastActivityDateTime = Date.Now

    Try

      'ensure any/all cache items are removed if expired regardless of the incoming parameters
      For n As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'use the first cached item that meets the parameters (in most recent order) 
      For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
        'normal cache
        If item.IsMaxRows Then
          'if the previous cache was larger than max rows then automically use it as it includes the current request
          If GeneralHelpers.ExactMatch(item.IsNotSelection, New Boolean?(IsNotSelection)) Then
            ' A truncated item is reused only for the exact same IsNotSelection value.
            cacheItem = item
            Exit For
          End If
        Else
          ' Only an item loaded with True is skipped when False is asked; an item loaded with
          ' False is reused for True and narrowed by ApplyLinq.
          If item.IsNotSelection AndAlso item.IsNotSelection <> IsNotSelection Then
            Continue For
          End If
          cacheItem = item
          Exit For
        End If
      Next

      'check in cache data exists or check for expiry
      If cacheItem.MasterData Is Nothing Then

        'create a unique code to use as key
        cacheItem.CacheItemID = Date.Now.Ticks

        'get the connection
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductType_SimpleList)

        'get the cache expiry time (this is also the refresh schedule)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductType_SimpleList)

        'get the maximum row return restriction
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductType_SimpleList)

        'get the data
        Dim Conn As New QUAVIRA.Common.DAL.Framework.Connection

        Dim Cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim DT As New DataTable

        'Performance monitoring
        Dim startTicks As Long = Date.Now.Ticks
        cacheItem.Parameters = cacheItem.SQLParameters

        Try

          ' Shown only when going to the database; hidden in the outer Finally.
          RENNONOR.ShowDALHourGlass?.Invoke()

          'open connection
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

          Cmd = New SqlClient.SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
          Cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

          'run command
          adapter.SelectCommand = Cmd
          DT.BeginLoadData()
          adapter.Fill(DT)
          DT.EndLoadData()

          ''handle maximum row restriction
          If DT.Rows.Count > cacheItem.MaxRows Then
            ' When MaxRows has no value the comparison gives Nothing, which If treats as False, so
            ' .Value below is read only when set.
            cacheItem.IsMaxRows = True
            ' E.g. MaxRows 200 with 260 rows fetched keeps the first 200.
            DT = If(cacheItem.MaxRows.Value > 0, DT.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable, DT.Clone())
          End If

          'add to the cache
          cacheItem.MasterData = DT

          'only cache non error returns (ie. network not present)
          CacheItemList.Add(cacheItem)

          'log performance of successful refresh
          cacheItem.Finalise(webUserName, startTicks)

        Catch ex As SqlClient.SqlException

          'log performance of failed refresh
          cacheItem.Finalise(webUserName, startTicks, , , ex)

        Catch ex As Exception

          'log performance of failed refresh
          cacheItem.Finalise(webUserName, startTicks, , ex)

        Finally

          'close connection
          If Conn IsNot Nothing Then Conn.CloseConn()
          ' There is no Using block here, so the connection is disposed explicitly after closing.
          Conn.Dispose()
          adapter.Dispose()

        End Try

        'return errors
        If Not cacheItem.Success Then
          ' Add comes after Fill, so a load that throws is not cached and the next call queries
          ' again.
          Return cacheItem
        End If

      End If

      'handle maximum row restriction
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

      'apply Linq Filter
      Return cacheItem.ApplyLinq(IsNotSelection)

    Finally
      ' Runs on every exit, including cache hits and the early error return.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
