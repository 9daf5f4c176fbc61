' Fetches the parameterless composite location list through a stored procedure and caches results
' per API instance. Get first drops expired cache items. It then reuses the surviving item with
' the latest expiry; otherwise it runs the procedure, caps the rows at MaxRows, caches the item
' and finalises it. Show and hide hourglass callbacks bracket the work, and the hide always runs.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports QUAVIRA.Common.Enums

Namespace DAL.Silos.Location_CompositeList
  Public Class API

    ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared cache of fetched results for this API instance; Get both purges and adds to it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location_CompositeList"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' the Date.Now ticks taken when the item was fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Any()
      End Get
    End Property

    Public Function [Get]() As CacheItem
      Dim lrsp As CacheItem
      ' This default item has no MasterData, so it stays in use and triggers a database fetch only
      ' when no cached item survives.
      Dim lrs As CacheItem = New CacheItem() With {.ProcName = "usp_GetLocation_CompositeList", .RootName = "Location_CompositeList", .RootDisplayName = "Location_CompositeList"}
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'Handle any expired results
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        'Search for any match returning the most recent one first
        For Each item As CacheItem In From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending
          lrs = item
          Exit For
        Next
        If lrs.MasterData Is Nothing Then
          'Call API
          lrs.CacheItemID = Date.Now.Ticks
          lrs.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation_CompositeList)
          lrs.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation_CompositeList)
          lrs.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation_CompositeList)
          Dim conn As Connection = New Connection()
          Dim cmd As SqlCommand
          Dim adapter As SqlDataAdapter = New SqlDataAdapter()
          Dim apiData As DataTable = New DataTable()
          Dim startTicks As Long = Date.Now.Ticks
          lrs.Parameters = lrs.SQLParameters()
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open is raised as an exception so the catch blocks below record it through
            ' Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = lrs.QueryTimeout, .CommandText = lrs.ProcName}
            cmd.Parameters.AddRange(lrs.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            apiData.BeginLoadData()
            adapter.Fill(apiData)
            apiData.EndLoadData()
            Dim rowCount As Integer = apiData.Rows.Count
            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only
            ' the first 500 rows are kept.
            If rowCount > lrs.MaxRows Then
              lrs.IsMaxRows = True
              apiData = (From R In apiData Take lrs.MaxRows).CopyToDataTable
            End If
            lrs.MasterData = apiData
            ' Only a successful fill reaches this line, so failed fetches never enter the cache.
            CacheItemList.Add(lrs)
            lrs.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlex As SqlException
            lrs.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            lrs.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' A failed fetch returns early; the outer Finally still hides the hourglass.
          If Not lrs.Success Then Return lrs
        End If
        If lrs.IsMaxRows Then
          ' Runs for cached truncated items as well as for fresh ones.
          RENNONOR.HandleDALIsMaxRows?.Invoke(lrs)
        End If
        ' The cached instance itself is returned, not a copy, so callers share its MasterData.
        lrsp = lrs
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
      Return lrsp
    End Function


  End Class
End Namespace
