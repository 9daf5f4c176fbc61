Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StockType
''' <summary>
''' Stock type silo: runs usp_GetStockType, caches each result with its filter values, and answers
''' later calls from a fitting cached result.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    ' need this to create command dynamically, new a connection up in each DAL method
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "StockType"

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of stock types.
  ''' </summary>
  Public Function [Get](Optional IsNotBrokingBonded As Boolean = False,
                      Optional IsNotDutyOnly As Boolean = False,
                      Optional IsPurchaseOrder As Boolean = False,
                      Optional StockTypeID As Integer? = Nothing,
                      Optional IsNotBondedInBondDelivery As Boolean = False,
                      Optional IsDutyPaidOrBonded As Boolean = False) As CacheItem

    ' Holds the caller's filter values; if no cached entry fits, this item is filled from the
    ' database and cached with them.
    Dim item = New CacheItem(IsNotBrokingBonded, IsNotDutyOnly, IsPurchaseOrder, StockTypeID, IsNotBondedInBondDelivery, IsDutyPaidOrBonded)
    With item
      .ProcName = "usp_GetStockType"
      .RootName = "StockType"
      .RootDisplayName = "StockType"
    End With
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now ' used to record the start of a silo access, for tooling such as the API SVCS silo monitor screen etc

    Try

      ' start with removing all expired items from the cache
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next
      ' we need to check if we already have one that isn't expired
      ' loop through starting with latest expiring items
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
        ' A truncated entry holds only the first MaxRows rows, so it is reused only for exactly
        ' the same flags and ID.
        If cachedItem.IsMaxRows Then
          If (cachedItem.IsNotBrokingBonded.ExactMatch(IsNotBrokingBonded) AndAlso cachedItem.IsNotDutyOnly.ExactMatch(IsNotDutyOnly) AndAlso
               cachedItem.IsPurchaseOrder.ExactMatch(IsPurchaseOrder) AndAlso cachedItem.StockTypeID.ExactMatch(StockTypeID) AndAlso
               cachedItem.IsNotBondedInBondDelivery.ExactMatch(IsNotBondedInBondDelivery) AndAlso cachedItem.IsDutyPaidOrBonded.ExactMatch(IsDutyPaidOrBonded)) Then
            ' if it's max rows then just check the params are the same and grab it
            item = cachedItem
            Exit For
          End If
        Else
          ' Skip an entry with a flag set that the caller leaves unset, or with a StockTypeID that
          ' differs. Flags the entry left False and a missing ID are applied later in memory by
          ' ApplyLinq. Example: an entry fetched with all flags False and no ID fits every call.
          If (cachedItem.IsNotBrokingBonded AndAlso cachedItem.IsNotBrokingBonded <> IsNotBrokingBonded) OrElse (cachedItem.IsNotDutyOnly AndAlso cachedItem.IsNotDutyOnly <> IsNotDutyOnly) OrElse (cachedItem.IsPurchaseOrder AndAlso cachedItem.IsPurchaseOrder <> IsPurchaseOrder) OrElse (cachedItem.StockTypeID.HasValue AndAlso Not cachedItem.StockTypeID.ExactMatch(StockTypeID)) OrElse (cachedItem.IsNotBondedInBondDelivery AndAlso cachedItem.IsNotBondedInBondDelivery <> IsNotBondedInBondDelivery) OrElse (cachedItem.IsDutyPaidOrBonded AndAlso cachedItem.IsDutyPaidOrBonded <> IsDutyPaidOrBonded) Then
            ' otherwise see if we have enough greater rows to not matter with the extra params
            Continue For
          Else
            item = cachedItem
            Exit For
          End If
        End If
      Next

      ' No data means no cached entry was chosen, because entries get MasterData before they are
      ' added to the cache.
      If item.MasterData Is Nothing Then
        item.CacheItemID = System.DateTime.Now.Ticks
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockType)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockType)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockType)

        Dim conn = New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter = New SqlClient.SqlDataAdapter
        Dim dtable = New DataTable
        Dim startTicks As Long = Date.Now.Ticks()

        ' use cacheitem sql parameters for basic query (use these afterward for memory query level)
        item.Parameters = item.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          ' prepare the query
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
          ' SQLParameters builds a new list on each read, separate from the one kept in
          ' item.Parameters.
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)

          ' execute the query
          adapter.SelectCommand = cmd

          ' ok go and fill the master table
          dtable.BeginLoadData()
          adapter.Fill(dtable)
          dtable.EndLoadData()
          ' The full result is fetched, then cut. Example: MaxRows 500 and 620 rows keeps the
          ' first 500 and marks the item as truncated.
          If dtable.Rows.Count() > item.MaxRows Then
            item.IsMaxRows = True
            dtable = If(item.MaxRows > 0, dtable.AsEnumerable.Take(item.MaxRows).CopyToDataTable, dtable.Clone())
          End If
          item.MasterData = dtable

          ' finally, add the item to the cache
          CacheItemList.Add(item)
          item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' On failure the item is returned as it is, without in-memory filtering.
        If Not item.Success Then
          Return item
        End If

      End If

      ' Raised for truncated results whether they came from the cache or from a new query.
      If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

      ' a temporary item that we will return back to the caller, but don't cache
      Return item.ApplyLinq(IsNotBrokingBonded, IsNotDutyOnly, IsPurchaseOrder, StockTypeID, IsNotBondedInBondDelivery, IsDutyPaidOrBonded)

    Finally
      ' Runs on every exit, including cache hits where no show call was made.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
