Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.ClientReceipt_Balance
''' <summary>
''' Fetches and caches single-client balances. CacheItemList is a concurrent collection shared by
''' every caller of this instance.
''' </summary>
Public Class API

#Region "Properties, attributes etc"

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheName As String = "ClientReceipt_Balance"

  ''' <summary>
  ''' Say whether a cache item exists by its CacheItemID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

#End Region

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region "GetXXX"

  Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem
    Dim item As New CacheItem(ClientID)

    item.ProcName = "usp_GetClientReceipt_Balance"
    item.RootName = "ClientReceipt_Balance"
    item.RootDisplayName = "ClientReceipt_Balance"

    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' First remove any expired items
      For n As Integer = 1 To Me.CacheItemList.Count
        Dim i As CacheItem = Nothing
        If Not Me.CacheItemList.TryTake(i) Then Exit For
        If i.ExpiryDateTime > DateTime.Now Then
          Me.CacheItemList.Add(i)
        End If
      Next

      ' Now try and find an unexpired cache that exactly matches the incoming parameters
      For Each i As CacheItem In Me.CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
        If i.IsMaxRows Then
          ' We have reached the max rows for this set, but is it for this data item?
          If GeneralHelpers.ExactMatch(i.ClientID, ClientID) Then
            item = i
            Exit For
          End If
        Else
          ' Not a max rows item so we can see whether it is an exact match
          If GeneralHelpers.ExactMatch(i.ClientID, ClientID) Then
            item = i
            Exit For
          End If
        End If
      Next

      ' A cached match already has MasterData and a new item has none, so Nothing here means a
      ' cache miss.
      If item.MasterData Is Nothing Then
        ' Nothing in the cache so we need to go off and try and get the data.

        ' Ah OK, we need to fetch the data
        item.CacheItemID = DateTime.Now.Ticks
        ' The same key, 67, is used for the timeout, expiry and row-limit lookups.
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientReceipt_Balance)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientReceipt_Balance)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientReceipt_Balance)
        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks
        item.Parameters = item.SQLParameters
        Try
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Populate dt with data here
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand
            With cmd
              .Connection = conn.Conn
              .CommandType = Data.CommandType.StoredProcedure
              .CommandTimeout = item.QueryTimeout
              .CommandText = item.ProcName
            End With
            cmd.Parameters.AddRange(item.SQLParameters.ToArray)

            adapter.SelectCommand = cmd
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' See whether we have reached the max row return level for this data 
            If dt.Rows.Count > item.MaxRows Then
              item.IsMaxRows = True

              ' We are here because we have reached the max rows level
              ' Remove the rows so we only have the safe number as returned from the stored proc
              dt = (From r In dt Take item.MaxRows.Value).CopyToDataTable
            End If

            item.MasterData = dt

            ' Add the item to the list before we start processing this avoids duplicate fetches of the same data
            Me.CacheItemList.Add(item)
            ' Errors are not rethrown here. They go to Finalise, and callers learn of them through
            ' item.Success.
            item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            ' Some sql error
            item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          End Try
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed fetch returns before the max-rows handler runs.
        If Not item.Success Then
          ' Ouch, something has gone wrong
          Return item
        End If
      End If

      If item.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(item)
      End If
      Return item
    Finally
      ' Runs on every path, including cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class

End Namespace
