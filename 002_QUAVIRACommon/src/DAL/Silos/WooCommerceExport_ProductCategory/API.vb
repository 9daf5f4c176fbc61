' Fetches the rows of usp_GetWooCommerceExport_ProductCategory for one export product ID and keeps
' them in an in-memory cache. Get first removes expired CacheItem entries from CacheItemList and
' then looks for an entry with the same ExportProductID. Only on a miss does it query the
' database, cap the row count and add the result to the list. CacheItem stores the nullable ID and
' turns it into the procedure's only parameter.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceExport_ProductCategory
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_ProductCategory"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList _
                  .Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property
    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ByVal ExportProductID As Integer? = Nothing) As CacheItem
      Dim returnValue As New CacheItem(ExportProductID) With {.ProcName = "usp_GetWooCommerceExport_ProductCategory", .RootName = "WooCommerceExport_ProductCategory", .RootDisplayName = "WooCommerceExport_ProductCategory"}
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' The loop runs once for each entry present at the start. Every entry is taken from the
        ' front and put back at the end only if it has not expired. Starting with four entries,
        ' two of them expired, leaves two.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Both branches call ExactMatch, so the IsMaxRows flag does not change how an
        ' ExportProductID is matched here. The descending expiry order still picks the matching
        ' entry with the most time left.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.ExportProductID, ExportProductID) Then
              returnValue = cachedItem
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(cachedItem.ExportProductID, ExportProductID) Then
              returnValue = cachedItem
              Exit For
            End If
          End If
        Next
        ' An unfilled MasterData means no cached entry was found. The new item gets the current
        ' tick count as the ID checked by CacheExists.
        If returnValue.MasterData Is Nothing Then
          returnValue.CacheItemID = Date.Now.Ticks
          returnValue.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductCategory)
          returnValue.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductCategory)
          returnValue.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductCategory)
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          ' Each read of SQLParameters creates a new list, so Parameters and the command's
          ' parameters are separate lists.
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

            ' If MaxRows is Nothing the comparison is Nothing and the table stays whole. With
            ' MaxRows 100 and 130 rows, the first 100 rows are kept and IsMaxRows is set. With
            ' MaxRows 0, Clone returns the columns with no rows, since CopyToDataTable throws on
            ' an empty sequence.
            If dt.Rows.Count > returnValue.MaxRows Then
              returnValue.IsMaxRows = True
              dt = If(returnValue.MaxRows.Value > 0, dt.AsEnumerable.Take(returnValue.MaxRows.Value).CopyToDataTable, dt.Clone())
            End If

            returnValue.MasterData = dt
            ' Only reached after a successful fill, so errors never leave an entry in the cache.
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

          ' A failed fetch goes back to the caller here and skips the max-rows callback.
          If Not returnValue.Success Then
            Return returnValue
          End If
        End If

        If returnValue.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(returnValue)
        End If

        Return returnValue

      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try
    End Function
  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ExportProductID As Integer?

#Region " Helper Properties "
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        ' Int input parameter built from Me.ExportProductID, which may be Nothing.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExportProductID", SqlDbType.Int, ParameterDirection.Input, Me.ExportProductID))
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
    Sub New(ByVal ExportProductID As Integer?)
      Me.ExportProductID = ExportProductID
    End Sub
  End Class

  Public Module Fields
    Public EXPORTPRODUCTID As String = "EXPORTPRODUCTID"
    Public WOOCOMMERCECATEGORYID As String = "WOOCOMMERCECATEGORYID"
  End Module
End Namespace
