' Fetches locations for a search text, an active flag and an optional location type, caching
' results per API instance. Get drops expired items and then looks for a reusable cached item,
' newest expiry first. If none fits, it queries the stored procedure, caps the rows at MaxRows and
' caches the result. Every successful result, fresh or cached, then passes through ApplyLinq with
' the requested IsActive and LocationTypeID before being returned.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports QUAVIRA.Common.Enums

Namespace DAL.Silos.Location_List
  Public Class API

    ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared cache for this API instance; Get both purges and adds to it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location_List"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Any()
      End Get
    End Property

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False, Optional LocationTypeID As Integer? = Nothing) As CacheItem
      Dim lrsp As CacheItem
      ' The new item carries the requested filters; if no cached item fits, this is the item that
      ' gets queried and cached.
      Dim lrs As CacheItem = New CacheItem(DBSearchText, IsActive, LocationTypeID) With {.ProcName = "usp_GetLocation_List", .RootName = "Location_List", .RootDisplayName = "Location_List"}
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'Handle any expired results
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        'Search for any match returning the most recent one first
        For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
          ' A truncated item is reused only when all three inputs match exactly, because a capped
          ' row set may lack rows the request needs.
          If item.IsMaxRows Then
            If (QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.LocationTypeID, LocationTypeID)) Then
              lrs = item
              Exit For
            End If
          ElseIf item.DBSearchText <> DBSearchText Then
            Continue For
          ElseIf item.IsActive AndAlso item.IsActive <> IsActive Then
            Continue For
          ElseIf item.LocationTypeID IsNot Nothing AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.LocationTypeID, LocationTypeID) Then
            Continue For
          Else
            lrs = item
            Exit For
          End If
        Next
        ' No usable item was found, so lrs is still the freshly built item and the database is
        ' queried.
        If lrs.MasterData Is Nothing Then
          'Call API
          lrs.CacheItemID = Date.Now.Ticks
          lrs.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation_List)
          lrs.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation_List)
          lrs.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation_List)
          Dim conn As Connection = New Connection()
          Dim cmd As SqlCommand
          Dim adapter As SqlDataAdapter = New SqlDataAdapter()
          Dim apiData As DataTable = New DataTable()
          Dim startTicks As Long = Date.Now.Ticks
          lrs.Parameters = lrs.SQLParameters()
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = lrs.QueryTimeout, .CommandText = lrs.ProcName}
            cmd.Parameters.AddRange(lrs.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            apiData.BeginLoadData()
            adapter.Fill(apiData)
            apiData.EndLoadData()
            Dim rowCount As Integer = apiData.Rows.Count
            ' For example, with MaxRows 200 and 350 rows returned, IsMaxRows is set and the first
            ' 200 rows are kept.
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
          ' A failed fetch is returned as is, skipping ApplyLinq; the outer Finally still hides
          ' the hourglass.
          If Not lrs.Success Then Return lrs
        End If
        If lrs.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(lrs)
        End If
        ' Filtering runs against the requested values, so a broader cached item yields a narrower
        ' result.
        lrsp = lrs.ApplyLinq(IsActive, LocationTypeID)
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
      Return lrsp
    End Function


  End Class
End Namespace
