' Fetches the rows of usp_GetWooCommerceExport_ProductBySKU for one SKU and keeps them in a small
' in-memory cache. Get first drops expired CacheItem entries from CacheItemList, then reuses an
' entry whose SKU matches. On a miss it opens a connection, fills a DataTable, trims it to the
' configured row limit and adds the new item to the list. CacheItem holds the SKU and turns it
' into the procedure's single parameter.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceExport_ProductBySKU
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_ProductBySKU"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList _
                  .Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property
    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ByVal SKU As String = Nothing) As CacheItem
      Dim returnValue As New CacheItem(SKU) With {.ProcName = "usp_GetWooCommerceExport_ProductBySKU", .RootName = "WooCommerceExport_ProductBySKU", .RootDisplayName = "WooCommerceExport_ProductBySKU"}
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Count is read once, so each entry present at the start is taken once. The default
        ' BlockingCollection store is first-in first-out, so unexpired items go back to the end
        ' and expired ones are dropped. Three items with one expired leave two.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Sorting by descending expiry means that when several entries match, the one with the
        ' most time left wins. Truncated entries are compared with GeneralHelpers.ExactMatch, and
        ' full ones with plain string equality.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.SKU, SKU) Then
              returnValue = cachedItem
              Exit For
            End If
          Else
            If cachedItem.SKU = SKU Then
              returnValue = cachedItem
              Exit For
            End If
          End If
        Next
        ' MasterData is still Nothing only when nothing matched, because the item built above was
        ' never filled. The tick count then becomes the ID that CacheExists looks up.
        If returnValue.MasterData Is Nothing Then
          returnValue.CacheItemID = Date.Now.Ticks
          returnValue.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductBySKU)
          returnValue.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductBySKU)
          returnValue.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductBySKU)
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          ' SQLParameters builds a new list on each read, so the command below gets its own list,
          ' separate from the one kept in Parameters.
          returnValue.Parameters = returnValue.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnValue.QueryTimeout, .CommandText = returnValue.ProcName}
            cmd.Parameters.AddRange(returnValue.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' MaxRows is nullable, and if it is Nothing the comparison yields Nothing, so nothing
            ' is trimmed. With MaxRows 500 and 620 rows, IsMaxRows is set and the first 500 rows
            ' are kept. With MaxRows 0, Clone keeps the columns but no rows, because
            ' CopyToDataTable throws on an empty sequence.
            If dt.Rows.Count > returnValue.MaxRows Then
              returnValue.IsMaxRows = True
              dt = If(returnValue.MaxRows.Value > 0, dt.AsEnumerable.Take(returnValue.MaxRows.Value).CopyToDataTable, dt.Clone())
            End If

            returnValue.MasterData = dt
            ' Only a fill that succeeded reaches this line, so failed fetches are never cached.
            CacheItemList.Add(returnValue)
            returnValue.Finalise(webUserName, startTicks)

          Catch ex As SqlException
            returnValue.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            returnValue.Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed result returns here without the max-rows callback. The outer Finally still
          ' hides the hourglass.
          If Not returnValue.Success Then
            Return returnValue
          End If
        End If

        If returnValue.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(returnValue)
        End If

        Return returnValue

      Finally
        RENNONOR.HideDALHourGlass?.Invoke
      End Try
    End Function
  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SKU As String

#Region " Helper Properties "
    ''' <summary>
    ''' Builds a single VarChar input parameter named SKU from the current SKU each time it is read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SKU", SqlDbType.VarChar, ParameterDirection.Input, Me.SKU))
        Return parameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(Me.SQLParameters)
        Return parameters
      End Get
    End Property
#End Region

    Sub New()
    End Sub
    Sub New(ByVal SKU As String)
      Me.SKU = SKU
    End Sub
  End Class

  Public Module Fields
    Public CASESIZE As String = "CASESIZE"
    Public PRODUCTID As String = "PRODUCTID"
    Public SKU As String = "SKU"
    Public ISBONDED As String = "ISBONDED"
    Public ISDUTYPAID As String = "ISDUTYPAID"
  End Module
End Namespace
