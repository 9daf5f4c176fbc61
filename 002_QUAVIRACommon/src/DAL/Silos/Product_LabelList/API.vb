' Serves the label list by returning a cached result table while one is still unexpired, and
' otherwise running a parameterless stored procedure and caching its rows. Get first drops expired
' entries from the shared CacheItemList, then reuses the entry with the latest expiry. Only when
' nothing is left does it open a connection, fill a DataTable, cap it at MaxRows and add the new
' item to the list before finalising it. CacheExists looks up entries by the tick-based ID that
' Get stamps on each new item.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_LabelList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store shared by every Get call on this instance; Get takes entries out of it
    ''' only to discard expired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_LabelList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (CacheItemList.Where(Function(item) _
                                      item.CacheItemID = id).Any())
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem

      Dim cacheItem As New CacheItem()

      With cacheItem
        .ProcName = "usp_GetProduct_LabelList"
        .RootName = "Product_LabelList"
        .RootDisplayName = "Product_LabelList"
      End With

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Each entry is taken once and only unexpired ones are put back. The bound is read once
        ' before the loop, so items re-added during the pass do not extend it.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Any surviving entry can serve this call because the procedure takes no parameters, and
        ' the one expiring last is picked. If the list is empty, cacheItem stays the new item
        ' whose MasterData is Nothing.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          cacheItem = item
          Exit For
        Next

        If cacheItem.MasterData Is Nothing Then

          ' A tick-based ID is stamped on the new entry, and CacheExists later matches against it.
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_LabelList)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_LabelList)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_LabelList)

          Dim conn As New Connection()
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }

            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
            ' rows are kept. With MaxRows 0, Clone keeps only the schema, since CopyToDataTable
            ' throws on an empty sequence.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
            End If

            cacheItem.MasterData = dt
            ' The item is added to the cache before Finalise, so later calls can reuse it. A
            ' failure before this Add leaves nothing cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(webUserName, startTicks)

          Catch ex As SqlClient.SqlException
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load returns here, before the max-rows handler runs.
          If Not cacheItem.Success Then Return cacheItem

        End If

        ' This also runs on cache hits, so a reused capped result reports its truncation on every
        ' call.
        If cacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem

      Finally
        ' This runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem : Inherits Framework.CacheItem

    ''' <summary>
    ''' A new list is built on each read and nothing is added to it, so the procedure is called with
    ''' no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)

      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)

        Return parameters

      End Get

    End Property

    ''' <summary>
    ''' Starts from the SQL parameters, giving the same entries in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)

      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)

        parameters.AddRange(SQLParameters)

        Return parameters

      End Get

    End Property


  End Class

  ''' <summary>
  ''' String constants for the result's column names, each equal to its own name.
  ''' </summary>
  Public Module Fields

    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTNAME As String = "PRODUCTNAME"
    Public REGIONNAME As String = "REGIONNAME"
    Public SHORTTASTINGNOTE As String = "SHORTTASTINGNOTE"
    Public VINTAGE As String = "VINTAGE"
    Public RETAILPRICETEXT As String = "RETAILPRICETEXT"

  End Module


End Namespace
