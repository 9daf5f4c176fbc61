' Serves the invalid product price import rows from an in-memory cache and calls a parameterless
' stored procedure only when no live cached result exists. Get drops expired entries from
' CacheItemList and then reuses the live entry with the latest expiry. Otherwise it opens a
' connection, fills a DataTable, cuts it to the configured row limit, adds it to the list and
' records the outcome through Finalise. CacheExists checks the same list by ID.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice_InvalidImport
  Public Class API

#Region " Constants and Declarations "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared store for every result this instance has filled; Get both prunes it and appends to
    ''' it, and an item stays until a later Get finds it expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductPrice_InvalidImport"

#End Region

#Region " Properties "

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#Region " Methods "

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
      Dim cacheitem As New CacheItem
      With cacheitem
        .ProcName = "usp_GetProductPrice_InvalidImport"
        .RootName = "ProductPrice_InvalidImport"
        .RootDisplayName = "ProductPrice_InvalidImport"
      End With
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'remove expired items from the cache list
        For i As Integer = 1 To CacheItemList.Count
          Dim cacheitem2 As CacheItem = Nothing
          If CacheItemList.TryTake(cacheitem2) AndAlso cacheitem2.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheitem2)
        Next
        'retrieve corresponding item from CacheItems
        For Each cache As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          cacheitem = cache : Exit For
        Next
        'run the stored procedure and fill the cache
        If cacheitem.MasterData Is Nothing Then
          With cacheitem
            ' The tick count at fill time becomes the ID that CacheExists looks up.
            .CacheItemID = Date.Now.Ticks
            .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductPrice_InvalidImport)
            .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductPrice_InvalidImport)
            .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductPrice_InvalidImport)
          End With
          Dim conn As New Connection, adapter As New SqlDataAdapter, dtbl As New DataTable
          Dim cmd As SqlCommand, startTicks As Long = Date.Now.Ticks
          cacheitem.Parameters = cacheitem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheitem.QueryTimeout, .CommandText = cacheitem.ProcName}
            cmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd
            dtbl.BeginLoadData() : adapter.Fill(dtbl) : dtbl.EndLoadData()
            Dim rowcount = dtbl.Rows.Count
            ' Example: MaxRows 100 with 150 rows returned keeps the first 100 and sets IsMaxRows;
            ' MaxRows 0 keeps only the column layout; a null MaxRows makes the comparison false,
            ' so nothing is cut.
            If rowcount > cacheitem.MaxRows Then
              cacheitem.IsMaxRows = True
              dtbl = If(cacheitem.MaxRows.Value > 0, dtbl.AsEnumerable.Take(cacheitem.MaxRows.Value).CopyToDataTable, dtbl.Clone())
            End If
            cacheitem.MasterData = dtbl
            ' The item is added before Finalise, so only a fill that got past Fill without
            ' throwing is cached.
            CacheItemList.Add(cacheitem)
            cacheitem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlex As SqlException
            cacheitem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            cacheitem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn : conn.Dispose : adapter.Dispose
          End Try
          ' A failed fill returns here, before the truncation hook.
          If Not cacheitem.Success Then Return cacheitem
        End If
        'return either a new cache item or an existing cache item
        If cacheitem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
        Return cacheitem
      Finally
        ' Runs on every exit, including cache hits.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try
    End Function

#End Region

  End Class

#Region " Cache Expiry "
  Public Class CacheExpiry
  End Class
#End Region

End Namespace
