' Serves the invalid-import supplier price rows through an in-memory cache. Get first drops
' expired entries, then reuses the live entry that expires last. Only when no entry is left does
' it run the stored procedure, cap the rows at MaxRows and store the result. The procedure takes
' no parameters, so any live entry answers any call. CacheItemList is the shared state and
' CacheExists also reads it; RENNONOR supplies timeouts, row limits, the activity time and the
' hourglass and max-rows callbacks.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierPrice_InvalidImport
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "SupplierPrice_InvalidImport"
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
      Dim result As CacheItem
      Dim cacheItem As New CacheItem With {
                .ProcName = "usp_GetSupplierPrice_InvalidImport",
        .RootName = "SupplierPrice_InvalidImport",
        .RootDisplayName = "SupplierPrice_InvalidImport"
      }
      Dim webUserName As String = Nothing
      Dim conn As DAL.Framework.Connection
      Dim sqlCommand As SqlCommand
      Dim adapter As SqlDataAdapter
      Dim startTicks As Long
      Dim dt As DataTable
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' Takes each item once and puts back only those whose ExpiryDateTime is still in the
        ' future, so expired entries fall out of the cache; the loop bound Count is read once,
        ' before the first pass.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' The first item in descending expiry order is the one that lives longest; if the cache is
        ' empty, cacheItem stays the fresh item built above.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          cacheItem = item
          Exit For
        Next
        ' Cached items always have MasterData set before they are added, so a Nothing here means
        ' no live entry was found and the database must be queried.
        If cacheItem.MasterData Is Nothing Then
          ' The current ticks become the new entry's ID, which CacheExists looks up.
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierPrice_InvalidImport)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierPrice_InvalidImport)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierPrice_InvalidImport)
          conn = New DAL.Framework.Connection
          adapter = New SqlClient.SqlDataAdapter
          dt = New DataTable
          startTicks = Date.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            sqlCommand = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                          }
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = sqlCommand
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            ' Rows beyond MaxRows are cut and IsMaxRows is flagged: with MaxRows 500 and 620 rows,
            ' the first 500 are kept; with MaxRows 0, Clone keeps the columns but no rows.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
            End If
            cacheItem.MasterData = dt
            ' The item reaches the cache only after the fill completed without throwing, so a
            ' failed query leaves nothing cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As System.Data.SqlClient.SqlException
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' A failed item is returned as it is, and the max-rows callback is skipped; the outer
          ' Finally still hides the hourglass.
          If Not cacheItem.Success Then
            result = cacheItem
            Return result
          End If
        End If
        If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        result = cacheItem
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
      Return result
    End Function

  End Class
End Namespace
