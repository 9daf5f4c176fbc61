' Reads, saves and deletes broking client prices through stored procedures, keeping query results
' in an in-memory cache. Get first drops expired items, then looks for a cached item that can
' answer the request. A truncated (max-rows) item is used only on an exact match of every filter.
' Any other item with the same search text is used if each filter it was loaded with equals the
' request, so a broader cached result can serve a narrower request. On a miss Get runs
' usp_GetBrokingClientPrice, caps the rows and caches the table. Either way, ApplyLinq narrows the
' result to the request. Save and Delete run their procedures and then always clear this silo's
' cache and related caches.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BrokingClientPrice
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by all Get calls on this instance. Get prunes expired items from it, and CacheExpiry
  ''' clears it after saves and deletes.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem)
  Friend Property CacheName As String

#Region "GetConstructor"
  Public Sub New(appDbCredentials As AppDBCredentials)
    CacheItemList = New BlockingCollection(Of CacheItem)
    CacheName = "BrokingClientPrice"
    _appDbCredentials = appDbCredentials
  End Sub

  ' Bool: Does cache exist
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Cache item IDs are tick counts taken when an item is loaded. A caller holding an item can
      ' use this to check whether it is still cached after pruning or clearing.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  ''' <summary>
  ''' The Boolean flags default to False (Nothing converts to False for Boolean), so an omitted flag
  ''' cannot be told apart from an explicit False. Both mean "no restriction" when a cached item is
  ''' matched.
  ''' </summary>
  Public Function [Get](
                          Optional DBSearchText As String = Nothing,
                          Optional IsBiodynamic As Boolean = Nothing,
                          Optional IsFineWine As Boolean = Nothing,
                          Optional IsOrganic As Boolean = Nothing,
                          Optional IsSparkling As Boolean = Nothing,
                          Optional ProducerID As System.Nullable(Of Integer) = Nothing,
                          Optional ProductCategoryID As System.Nullable(Of Integer) = Nothing,
                          Optional ProductID As System.Nullable(Of Integer) = Nothing,
                          Optional ProductSubCategoryID As System.Nullable(Of Integer) = Nothing,
                          Optional ProductTypeID As System.Nullable(Of Integer) = Nothing,
                          Optional SellingClientID As System.Nullable(Of Integer) = Nothing,
                          Optional IsVegan As Boolean = Nothing,
                          Optional IsVegetarian As Boolean = Nothing
                           ) As CacheItem
    ' Holds the request values. It is replaced by a cached item if one fits; otherwise its
    ' MasterData stays Nothing and it is loaded below.
    Dim CacheItem As New CacheItem(
                                        DBSearchText,
                                        IsBiodynamic,
                                        IsFineWine,
                                        IsOrganic,
                                        IsSparkling,
                                        ProducerID,
                                        ProductCategoryID,
                                        ProductID,
                                        ProductSubCategoryID,
                                        ProductTypeID,
                                        SellingClientID,
                                        IsVegan,
                                        IsVegetarian
                                     )
    CacheItem.ProcName = "usp_GetBrokingClientPrice"
    CacheItem.RootName = "BrokingClientPrice"
    CacheItem.RootDisplayName = "BrokingClientPrice"
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      ' A BlockingCollection cannot remove a chosen item, so the whole collection is drained with
      ' TryTake and the unexpired items are added back. Example: items expiring at 10:00 and 10:30
      ' checked at 10:15 leave only the 10:30 item.
      If CacheItemList.Any(Function(ci) ci.ExpiryDateTime <= Date.Now) Then
        Dim kept As New List(Of CacheItem), taken As CacheItem = Nothing
        While CacheItemList.TryTake(taken)
          If taken.ExpiryDateTime > Date.Now Then kept.Add(taken)
        End While
        For Each k In kept : CacheItemList.Add(k) : Next
      End If

      ' Items with the latest expiry are tried first, so among several fitting items the one with
      ' the most time left wins.
      For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
        ' A truncated item holds only the first MaxRows rows, so filtering it further could miss
        ' rows. It therefore serves only a request identical on every filter.
        If item.IsMaxRows = True Then
          If ExactMatch(item.DBSearchText, DBSearchText) AndAlso
            ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
            ExactMatch(item.IsFineWine, IsFineWine) AndAlso
            ExactMatch(item.IsOrganic, IsOrganic) AndAlso
            ExactMatch(item.IsSparkling, IsSparkling) AndAlso
            ExactMatch(item.ProducerID, ProducerID) AndAlso
            ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
            ExactMatch(item.ProductID, ProductID) AndAlso
            ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
            ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
            ExactMatch(item.SellingClientID, SellingClientID) AndAlso
            ExactMatch(item.IsVegan, IsVegan) AndAlso
            ExactMatch(item.IsVegetarian, IsVegetarian) Then
            CacheItem = item : Exit For
          End If
        ElseIf item.DBSearchText = DBSearchText Then
          If item.IsBiodynamic AndAlso item.IsBiodynamic <> IsBiodynamic Then Continue For
          If item.IsFineWine AndAlso item.IsFineWine <> IsFineWine Then Continue For
          If item.IsOrganic AndAlso item.IsOrganic <> IsOrganic Then Continue For
          If item.IsSparkling AndAlso item.IsSparkling <> IsSparkling Then Continue For
          If item.ProducerID.HasValue AndAlso Not ExactMatch(item.ProducerID, ProducerID) Then Continue For
          If item.ProductCategoryID.HasValue AndAlso Not ExactMatch(item.ProductCategoryID, ProductCategoryID) Then Continue For
          If item.ProductID.HasValue AndAlso Not ExactMatch(item.ProductID, ProductID) Then Continue For
          If item.ProductSubCategoryID.HasValue AndAlso Not ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then Continue For
          If item.ProductTypeID.HasValue AndAlso Not ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
          If item.SellingClientID.HasValue AndAlso Not ExactMatch(item.SellingClientID, SellingClientID) Then Continue For
          If item.IsVegan AndAlso item.IsVegan <> IsVegan Then Continue For
          If item.IsVegetarian AndAlso item.IsVegetarian <> IsVegetarian Then Continue For
          CacheItem = item : Exit For
        End If
      Next
      ' OK, if we don't have an acceptable cache item, which is usual, then create one
      If CacheItem.MasterData Is Nothing Then
        ' Two items created in the same tick share an ID, and CacheExists still reports True for it.
        CacheItem.CacheItemID = Date.Now.Ticks
        ' The timeout, the cache lifetime in minutes and the row cap are each looked up per
        ' procedure from DataLayer settings.
        CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBrokingClientPrice)
        CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBrokingClientPrice)
        CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBrokingClientPrice)
        Dim conn As New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim StartTicks As Long = Date.Now.Ticks
        CacheItem.Parameters = CacheItem.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
          cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
          ' BeginLoadData and EndLoadData suspend notifications and constraint checks while Fill
          ' loads the rows.
          adapter.SelectCommand = cmd : dt.BeginLoadData() : adapter.Fill(dt) : dt.EndLoadData()
          ' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the first 500
          ' rows. With MaxRows 0, Clone keeps the columns and drops all rows, because
          ' CopyToDataTable throws on an empty sequence. If MaxRows has no value, the comparison
          ' does not give True and no cap applies.
          If dt.Rows.Count > CacheItem.MaxRows Then
            CacheItem.IsMaxRows = True
            dt = If(CacheItem.MaxRows.Value > 0, dt.AsEnumerable().Take(CacheItem.MaxRows.Value).CopyToDataTable(), dt.Clone())
          End If
          CacheItem.MasterData = dt
          ' The item is added only after the load has succeeded, so a failed load is never cached.
          CacheItemList.Add(CacheItem)
          CacheItem.Finalise(webUserName, StartTicks)
        Catch sqlex As SqlException
          CacheItem.Finalise(webUserName, StartTicks, , , sqlex)
        Catch ex As Exception
          CacheItem.Finalise(webUserName, StartTicks, , ex)
        Finally
          If Not conn Is Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try
        ' A failed load returns the unfiltered, uncached item. The next call with the same filters
        ' queries the database again.
        If Not CacheItem.Success Then Return CacheItem
      End If
      ' Raised for truncated items whether they were just loaded or found in the cache.
      If CacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
      End If
      ' Every filter except DBSearchText is passed, since the search text was already matched on
      ' the cache item and sent to the procedure.
      Return CacheItem.ApplyLinq(IsBiodynamic,
                                 IsFineWine,
                                 IsOrganic,
                                 IsSparkling,
                                 ProducerID,
                                 ProductCategoryID,
                                 ProductID,
                                 ProductSubCategoryID,
                                 ProductTypeID,
                                 SellingClientID,
                                 IsVegan,
                                 IsVegetarian
                                 )
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#Region "SaveSyncMethods"
  ' Save: Save the negotiated pricing information
  Public Function Save(
                        CommissionExcVAT As Nullable(Of Decimal),
                        ItemPriceExcVAT As Nullable(Of Decimal),
                        ProductID As Nullable(Of Integer),
                        SellingClientID As Nullable(Of Integer)
      ) As ProcResult
    ' SellingClientID is sent as InputOutput, and the value the procedure writes back becomes
    ' ProcResult.ReturnValue. A null output is raised as an error and recorded as a failure.
    Dim parameters As New List(Of SqlParameter), ProcResult As ProcResult
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      parameters.Add(ParameterHelper.CreateParameter("CommissionExcVAT", SqlDbType.Money, ParameterDirection.Input, CommissionExcVAT))
      parameters.Add(ParameterHelper.CreateParameter("ItemPriceExcVAT", SqlDbType.Money, ParameterDirection.Input, ItemPriceExcVAT))
      parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
      parameters.Add(ParameterHelper.CreateParameter("SellingClientID", SqlDbType.Int, ParameterDirection.InputOutput, SellingClientID))
      ProcResult = New ProcResult With {.ProcName = "usp_SaveBrokingClientPrice",
          .RootName = "BrokingClientPrice",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.SAVE}
      ' Clearing the caches happens in the inner Finally, so even a failed save drops cached price
      ' lists.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection, cmd As SqlClient.SqlCommand
      Dim StartTicks As Long = Date.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                   .CommandType = CommandType.StoredProcedure,
                   .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveBrokingClientPrice),
                   .CommandText = ProcResult.ProcName}
        cmd.Parameters.AddRange(parameters.ToArray)
        cmd.ExecuteNonQuery()
        If cmd.Parameters("@SellingClientID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SellingClientID")
        ProcResult.ReturnValue = CType(cmd.Parameters("@SellingClientID").Value, Nullable(Of Integer))
        ProcResult.Finalise(webUserName, StartTicks)
      Catch sqlex As SqlException
        ProcResult.Finalise(webUserName, StartTicks, , , sqlex)
      Catch ex As Exception
        ProcResult.Finalise(webUserName, StartTicks, , ex)
      Finally
        CacheExpiry.ExpireSaveRelatedCache() ' Need a new Select if cached data can't be updated
        If Not conn Is Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return ProcResult
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#Region "DeleteSyncMethods"
  ''' <summary>
  ''' Sends all three keys as plain inputs and reads no output, so ReturnValue is left unset.
  ''' StockTypeID is not among the Get filters, so cached Get results cannot be narrowed by it.
  ''' </summary>
  Public Function Delete(
                          ProductID As Nullable(Of Integer),
                           SellingClientID As Nullable(Of Integer),
                           StockTypeID As Nullable(Of Integer)
       ) As ProcResult
    Dim parameters As New List(Of SqlParameter), ProcResult As ProcResult
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
      parameters.Add(ParameterHelper.CreateParameter("SellingClientID", SqlDbType.Int, ParameterDirection.Input, SellingClientID))
      parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
      ProcResult = New ProcResult With {.ProcName = "usp_DeleteBrokingClientPrice",
          .RootName = "BrokingClientPrice",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.DELETE}
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection, cmd As SqlClient.SqlCommand
      Dim StartTicks As Long = Date.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                   .CommandType = CommandType.StoredProcedure,
                   .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteBrokingClientPrice),
                   .CommandText = ProcResult.ProcName}
        cmd.Parameters.AddRange(parameters.ToArray)
        cmd.ExecuteNonQuery()
        ProcResult.Finalise(webUserName, StartTicks)
      Catch sqlex As SqlException
        ProcResult.Finalise(webUserName, StartTicks, , , sqlex)
      Catch ex As Exception
        ProcResult.Finalise(webUserName, StartTicks, , ex)
      Finally
        CacheExpiry.ExpireDeleteRelatedCache() ' Need a new Select if cached data can't be updated
        If Not conn Is Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return ProcResult
    Finally
      ' Hides the indicator on every exit path, including an exception thrown while building the
      ' parameters.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region
End Class
End Namespace
