' Fetches the client-invoice-summary report for one optional ClientInvoiceSummaryID, reusing an
' unexpired cached result whose ID matches exactly. API.Get first prunes expired items from
' CacheItemList, then searches the rest, latest expiry first. On a miss it runs
' usp_GetSalesOrder_ClientInvoiceSummaryReport, trims the table to MaxRows, caches the item and
' finalises it with timing and any error. RENNONOR callbacks show and hide an hourglass and handle
' truncated results.
Option Explicit On
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.SalesOrder_ClientInvoiceSummaryReport
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Get adds items only after a fill succeeds and removes them only once they have expired.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property
    Sub New(appDbCredentials As AppDBCredentials)
      Me.CacheItemList = New BlockingCollection(Of CacheItem)
      Me.CacheName = "SalesOrder_ClientInvoiceSummaryReport"
      _appDbCredentials = appDbCredentials
    End Sub

    Function [Get](Optional ClientInvoiceSummaryID As Integer? = Nothing) As QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport.CacheItem
      ' Starts as an empty item holding the requested ID and is replaced by a cached item on a
      ' hit. Its MasterData staying Nothing marks a miss.
      Dim resultItem As New QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport.CacheItem(ClientInvoiceSummaryID)
      Dim webUserName As String = Nothing
      resultItem.ProcName = "usp_GetSalesOrder_ClientInvoiceSummaryReport"
      resultItem.RootName = "SalesOrder_ClientInvoiceSummaryReport"
      resultItem.RootDisplayName = "SalesOrder_ClientInvoiceSummaryReport"
      RENNONOR.LastActivityDateTime = Date.Now
      Try

        ' Takes each item out once and puts back only those whose ExpiryDateTime is still in the
        ' future, so expired items are dropped. Count is read once, when the loop starts.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Latest expiry first, so the most recently cached match wins. In both branches an item is
        ' reused only when GeneralHelpers.ExactMatch reports that its ID equals the requested one,
        ' truncated or not.
        For Each item In From x In CacheItemList Order By x.ExpiryDateTime Descending
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) Then
              resultItem = item
              Exit For
            End If
          Else
            If Not GeneralHelpers.ExactMatch(item.ClientInvoiceSummaryID, ClientInvoiceSummaryID) Then
              Continue For
            End If
            resultItem = item
            Exit For
          End If
        Next

        If resultItem.MasterData Is Nothing Then
          ' The current time in ticks serves as the ID that CacheExists looks up.
          resultItem.CacheItemID = System.DateTime.Now.Ticks
          resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryReport)
          resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryReport)
          resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_ClientInvoiceSummaryReport)
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim sqlDT As New DataTable

          Dim startTicks As Long = System.DateTime.Now.Ticks
          resultItem.Parameters = resultItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open throws with the connection's error text, which the general catch
            ' records through Finalise.
            If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
              Throw New System.Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = resultItem.QueryTimeout
            cmd.CommandText = resultItem.ProcName

            cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

            adapter.SelectCommand = cmd
            sqlDT.BeginLoadData()
            adapter.Fill(sqlDT)
            sqlDT.EndLoadData()

            Dim totalRowsReturned As Integer = sqlDT.Rows.Count
            ' Example: with MaxRows 500 and 612 rows returned, IsMaxRows is set and the first 500
            ' rows are kept. A MaxRows of 0 or less gives an empty clone, since
            ' Take(0).CopyToDataTable would throw on no rows.
            If totalRowsReturned > resultItem.MaxRows Then
              resultItem.IsMaxRows = True
              sqlDT = If(resultItem.MaxRows > 0, sqlDT.AsEnumerable().Take(resultItem.MaxRows).CopyToDataTable(), sqlDT.Clone())
            End If

            resultItem.MasterData = sqlDT

            ' Reached only after the fill succeeded, so failed queries are never cached. The
            ' cached object is the same instance that is returned to the caller.
            CacheItemList.Add(resultItem)
            resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            ' SQL errors go in Finalise's fifth argument and other exceptions in its fourth.
            resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As System.Exception
            resultItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' Failures return before the max-rows handler runs.
          If Not resultItem.Success Then
            Return resultItem
          End If
        End If

        ' Raised for truncated results whether they were freshly queried or taken from the cache.
        If resultItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
        End If

        Return resultItem

      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class

  Public Class CacheExpiry
  End Class

  ''' <summary>
  ''' Carries the report's one filter. SQLParameters rebuilds its parameter on each read, and
  ''' LinqParameters returns a separate copy.
  ''' </summary>
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ClientInvoiceSummaryID As Integer?

    ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
        parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceSummaryID))
        Return parameters
      End Get
    End Property

    ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
        parameters.AddRange(Me.SQLParameters)
        Return parameters
      End Get
    End Property

    Sub New()
      MyBase.New()
    End Sub

    Sub New(ClientInvoiceSummaryID As Integer?)
      MyBase.New()
      Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
    End Sub

  End Class
End Namespace
