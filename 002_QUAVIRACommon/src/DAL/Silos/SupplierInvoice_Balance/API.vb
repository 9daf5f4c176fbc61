' Answers supplier-invoice balance queries from an in-memory cache and calls the stored procedure
' only when no cached item fits the request. Get drops expired items, then searches for a reusable
' item, or fetches and caches a new one. It finally returns ApplyLinq's narrowed copy of the
' chosen item. Items live in CacheItemList and are identified by CacheItemID, which the default
' indexer looks up.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierInvoice_Balance
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by every Get call on this instance. The default BlockingCollection constructor backs it
  ''' with a ConcurrentQueue, so items come out in the order they were added.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
  Friend Property CacheName As String = "SupplierInvoice_Balance"

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal IsNotReconcilled As Boolean = False, Optional ByVal SupplierID As Integer? = Nothing, Optional ByVal SupplierTypeID As Integer? = Nothing, Optional ByVal IsActive As Boolean = False, Optional ByVal LastUnallocatedPurchaseOrderDateFrom As Date? = Nothing, Optional ByVal LastUnallocatedPurchaseOrderDateTo As Date? = Nothing) As CacheItem
    Dim ci As CacheItem = New CacheItem(DBSearchText, IsNotReconcilled, SupplierID, SupplierTypeID, IsActive, LastUnallocatedPurchaseOrderDateFrom, LastUnallocatedPurchaseOrderDateTo)
    ci.ProcName = "usp_GetSupplierInvoice_Balance"
    ci.RootName = "SupplierInvoice_Balance"
    ci.RootDisplayName = "SupplierInvoice_Balance"
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' Takes each item out once and re-adds only those whose ExpiryDateTime is still in the
      ' future. Re-added items go to the back of the queue, so when no other call touches the list
      ' meanwhile, Count iterations visit each item present at the start once.
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Items with the latest expiry are tried first, and the first match wins.
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
        ' A truncated item holds only part of its query's rows, so it is reused only when every
        ' filter passes ExactMatch against the request.
        If cachedItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsNotReconcilled, IsNotReconcilled) AndAlso GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) AndAlso GeneralHelpers.ExactMatch(cachedItem.SupplierTypeID, SupplierTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(cachedItem.LastUnallocatedPurchaseOrderDateFrom, LastUnallocatedPurchaseOrderDateFrom) AndAlso GeneralHelpers.ExactMatch(cachedItem.LastUnallocatedPurchaseOrderDateTo, LastUnallocatedPurchaseOrderDateTo) Then
            ci = cachedItem
            Exit For
          End If
        Else
          ' An untruncated item may be broader than the request: a filter left unset when it was
          ' cached (a Nothing ID or a False flag) is skipped here and applied later by ApplyLinq.
          ' For example, an item cached with SupplierID Nothing can serve a request for SupplierID
          ' 5 if the search text is equal and both dates pass ExactMatch.
          If cachedItem.DBSearchText <> DBSearchText Then Continue For
          If cachedItem.IsNotReconcilled AndAlso Not (cachedItem.IsNotReconcilled = IsNotReconcilled) Then Continue For
          If cachedItem.SupplierID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) Then Continue For
          If cachedItem.SupplierTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.SupplierTypeID, SupplierTypeID) Then Continue For
          If cachedItem.IsActive AndAlso Not (cachedItem.IsActive = IsActive) Then Continue For
          If Not GeneralHelpers.ExactMatch(cachedItem.LastUnallocatedPurchaseOrderDateFrom, LastUnallocatedPurchaseOrderDateFrom) Then Continue For
          If Not GeneralHelpers.ExactMatch(cachedItem.LastUnallocatedPurchaseOrderDateTo, LastUnallocatedPurchaseOrderDateTo) Then Continue For
          ci = cachedItem
          Exit For
        End If
      Next

      If ci.MasterData Is Nothing Then
        ' The tick count becomes the item's identity for the indexer.
        ci.CacheItemID = Date.Now.Ticks
        ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Balance)
        ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Balance)
        ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierInvoice_Balance)
        Dim conn As Connection = New Connection()
        Dim cmd As SqlCommand
        Dim adapter As SqlDataAdapter = New SqlDataAdapter()
        Dim dt As DataTable = New DataTable()
        Dim startTicks As Long = Date.Now.Ticks
        ci.Parameters = ci.SQLParameters
        Try
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            Dim rowCount As Integer = dt.Rows.Count
            ' MaxRows 500 with 620 returned rows keeps the first 500 and marks the item truncated;
            ' MaxRows 0 keeps an empty table with the same columns.
            If rowCount > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable(), dt.Clone())
            End If
            ci.MasterData = dt
            ' Reached only after a successful fill, so a failed query is not added to the cache.
            CacheItemList.Add(ci)
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          End Try
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try
        ' On failure the item is returned unfiltered, with whatever Success and error state
        ' Finalise left on it.
        If Not ci.Success Then
          Return ci
        End If
      End If

      If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
      Return ci.ApplyLinq(IsNotReconcilled, SupplierID, SupplierTypeID, IsActive)
    Finally
      ' Runs on every exit, including the early failure return, so the hourglass shown before the
      ' fetch is always hidden.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

Public Class CacheExpiry
End Class

End Namespace
