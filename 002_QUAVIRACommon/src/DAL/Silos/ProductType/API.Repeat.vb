Imports QUAVIRA.Common.DAL.Framework
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Code
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ProductType

Namespace DAL.Silos.ProductType
Partial Public Class API

  ''' <summary>
  ''' Credentials are kept per instance and used for every database load this instance makes.
  ''' </summary>
  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  '******** RUNTIME CACHE TABLE ********
  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

  '******** RUNTIME CACHE NAME ********
  Friend Property CacheName As String = "ProductType"

  '******** GET RUNTIME CACHE DATA ********
  Public Function [Get](
 ProductTypeID As Int32?) As CacheItem

    ' Starts as an empty request item; it is replaced below by a cached match or filled from the
    ' database.
    Dim cacheItem As New CacheItem(ProductTypeID)

    cacheItem.ProcName = "usp_GetProductType"
    cacheItem.RootName = "ProductType"
    cacheItem.RootDisplayName = "ProductType"

    'retrieve other input parameters from database cache configuration
    Dim appDB As String
    Dim appUser As String
    Dim appPw As String

    SetDBParams(appDB, appUser, appPw)

    Dim webUserName As String = Nothing

    'update last activity time to prevent automated log off
    RENNONOR.LastActivityDateTime = Date.Now

    ' The Finally hides the hourglass on every exit, including cache hits and the early error
    ' return.
    Try

      'ensure any/all cache items are removed if expired regardless of the incoming parameters
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      Dim CacheData As Boolean = False

      'use the first cached item that meets the parameters (in most recent order) 
      For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
        'normal cache
        If item.IsMaxRows Then
          'if the previous cache was larger than max rows then automically use it as it includes the current request
          If GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
            ' A truncated item holds only part of its result, so it is reused only for the exact
            ' same ProductTypeID.
            cacheItem = item
            Exit For
          End If
        Else
          ' An untruncated item is reused only if it was loaded with no ProductTypeID, since
          ' ApplyLinq can narrow that list to any ID.
          If Not (item.ProductTypeID Is Nothing) Then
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
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(RuntimeCacheUID.ProductTypeTable)

        'get the cache expiry time (this is also the refresh schedule)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(RuntimeCacheUID.ProductTypeTable)

        'get the maximum row return restriction
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(RuntimeCacheUID.ProductTypeTable)

        'get the data
        Using Conn As New QUAVIRA.Common.DAL.Framework.Connection

          'Performance monitoring
          Dim startTicks As Long = Date.Now.Ticks

          Dim Cmd As SqlClient.SqlCommand
          Dim sda As New SqlClient.SqlDataAdapter
          Dim DT As New DataTable

          'Performance monitoring
          startTicks = Date.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            ' Shown only when going to the database; hidden in the outer Finally.
            RENNONOR.ShowDALHourGlass?.Invoke()

            'open connection
            If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

            Cmd = New SqlClient.SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            Cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            'run command
            sda.SelectCommand = Cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill;
            ' EndLoadData restores them.
            DT.BeginLoadData()
            sda.Fill(DT)
            DT.EndLoadData()

            ''handle maximum row restriction
            If CBool(cacheItem.MaxRows < DT.Rows.Count) Then
              ' Marks the data as partial, so later lookups reuse it only for the same ID and
              ' HandleDALIsMaxRows fires on each return.
              cacheItem.IsMaxRows = True
              ' E.g. MaxRows 500 with 620 rows fetched keeps the first 500.
              DT = If(cacheItem.MaxRows > 0, DT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, DT.Clone())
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
            Conn.CloseConn()
            sda.Dispose()

          End Try

          'return errors
          If cacheItem.Success = False Then
            ' Add comes after Fill, so a load that throws is never cached and the next call
            ' queries again.
            Return cacheItem
          End If

        End Using

      End If

      'handle maximum row restriction
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

      'apply Linq Filter
      Return cacheItem.ApplyLinq(ProductTypeID)

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
