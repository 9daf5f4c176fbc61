Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierInvoice_Unallocated
''' <summary>
''' Loads unallocated supplier invoices and keeps each result in an in-process cache matched by
''' SupplierID.
''' </summary>
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials


  Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
  Friend Property CacheName() As String

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs come
      ' from DateTime.Now.Ticks.
      Return (From item In Me.CacheItemList Where item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    MyBase.New()

    Me.CacheItemList = New BlockingCollection(Of CacheItem)()

    Me.CacheName = "SupplierInvoice_Unallocated"

    _appDbCredentials = appDbCredentials

  End Sub

  ''' <summary>
  ''' If SupplierID is Nothing, null is sent to the procedure. Errors are recorded on the returned
  ''' item rather than thrown, so callers must check Success.
  ''' </summary>
  Public Function [Get](Optional SupplierID As Integer? = Nothing) As CacheItem

    Dim ret As New CacheItem(SupplierID)
    'Insert proc and root names plus root display name
    ret.ProcName = "usp_GetSupplierInvoice_Unallocated"
    ret.RootName = "SupplierInvoice_Unallocated"
    ret.RootDisplayName = "SupplierInvoice_Unallocated"

    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      'Check to see if any invalid cache items exist and remove them.
      For i As Integer = 1 To Me.CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
      Next

      'Try to return the most recent cache item which can satisfy the request
      For Each item In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
        ' Both branches need an exact SupplierID match, so truncated and complete results are
        ' reused alike.
        If item.IsMaxRows Then
          'Cache exists which does contain the max rows, but only return it if its parameters exactly match
          If GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
            ret = item
            Exit For
          End If
        Else
          'Cache exists which does not contain the max rows, but only return it if its parameters partially
          'match if the properties are a subset of the cached data set
          If (Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID)) Then
            Continue For
          End If

          ret = item
          Exit For
        End If

      Next

      ' A cached item always has MasterData set before it is added. Nothing here therefore means
      ' no item was taken from the cache.
      If ret.MasterData Is Nothing Then
        'No valid cache item found, load data then try to cache it
        ret.CacheItemID = DateTime.Now.Ticks
        ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Unallocated)
        ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Unallocated)
        ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Unallocated)

        Dim conn As New Connection()
        Dim cmd As SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As Data.DataTable = New DataTable()
        Dim startTicks = DateTime.Now.Ticks

        ret.Parameters = ret.SQLParameters

        Try
          Call RENNONOR.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          Else
            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ret.QueryTimeout, .CommandText = ret.ProcName}

            'Add parameters as SqlParameters into the request body
            cmd.Parameters.AddRange(ret.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()


            Dim rowCount As Integer = dt.Rows.Count
            ' Extra rows are dropped and IsMaxRows is set. For example, with MaxRows 500 and 620
            ' rows back, the item keeps 500 rows. With MaxRows 0 and any rows, an empty table
            ' with the same columns is kept.
            If (rowCount > ret.MaxRows) Then
              ret.IsMaxRows = True
              dt = If(ret.MaxRows > 0, dt.AsEnumerable.Take(ret.MaxRows).CopyToDataTable, dt.Clone())
            End If

            'Set masterdata
            ret.MasterData = dt

            'Add to cache
            Me.CacheItemList.Add(ret)

            'Debug: code executed to populate cache
            ret.Finalise(webUserName, startTicks)
          End If

        Catch ex As SqlClient.SqlException
          ' The exception is stored through Finalise, and the failed item is never cached.
          ret.Finalise(webUserName, startTicks, sqlException:=ex)

        Catch ex As Exception
          'Unhandled exception
          ret.Finalise(webUserName, startTicks, exception:=ex)

        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed load returns here, before the max-rows handler runs.
        If Not ret.Success Then Return ret
      End If

      ' This runs for cache hits as well as fresh loads.
      If ret.IsMaxRows Then Call RENNONOR.HandleDALIsMaxRows?.Invoke(ret)

      Return ret
    Finally
      ' The hourglass is hidden on every exit, including cache hits where it was never shown.
      Call RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

End Class
End Namespace
