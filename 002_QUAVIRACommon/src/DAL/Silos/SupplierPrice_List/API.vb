' Serves supplier price lists through an in-memory cache keyed by search text and optional
' filters. Get drops expired entries, then looks for a live entry that can answer the request. If
' none is found, it runs the stored procedure with the request's parameters, caps the rows at
' MaxRows and caches the result. Every returned success passes through ApplyLinq with the
' request's filters, so a broader cached result can be narrowed in memory. CacheItemList is shared
' with CacheExists, and RENNONOR supplies limits and callbacks.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierPrice_List
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "SupplierPrice_List"
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                              Optional DBSearchText As String = Nothing _
                              , Optional BatchSize As Integer? = Nothing _
                              , Optional IsActive As Boolean = Nothing _
                              , Optional ProducerID As Integer? = Nothing _
                              , Optional ProductID As Integer? = Nothing _
                              , Optional ProductTypeID As Integer? = Nothing _
                              , Optional StockTypeID As Integer? = Nothing _
                              , Optional SupplierID As Integer? = Nothing _
                              , Optional SupplierQuoteID As Integer? = Nothing _
                         ) As CacheItem
      Dim result As CacheItem
      ' The new item carries the request's filters, which SQLParameters turns into procedure
      ' arguments; it is used only if no cached entry matches.
      Dim cacheItem As New CacheItem(DBSearchText, BatchSize, IsActive, ProducerID, ProductID, ProductTypeID, StockTypeID, SupplierID, SupplierQuoteID) With {
                .ProcName = "usp_GetSupplierPrice_List",
        .RootName = "SupplierPrice_List",
        .RootDisplayName = "SupplierPrice_List"
      }
      Dim webUserName As String = Nothing
      Dim conn As DAL.Framework.Connection
      Dim sqlCommand As SqlCommand
      Dim adapter As SqlDataAdapter
      Dim startTicks As Long
      Dim dt As DataTable
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' Drops expired entries by taking each item once and putting back only the unexpired ones.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated entry holds only its first MaxRows rows, so a narrower request could miss
          ' rows past the cut; such an entry is reused only when every filter matches exactly.
          If item.IsMaxRows Then
            If ExactMatch(item.DBSearchText, DBSearchText) _
                      AndAlso ExactMatch(item.BatchSize, BatchSize) _
                      AndAlso ExactMatch(item.IsActive, IsActive) _
                      AndAlso ExactMatch(item.ProducerID, ProducerID) _
                      AndAlso ExactMatch(item.ProductID, ProductID) _
                      AndAlso ExactMatch(item.ProductTypeID, ProductTypeID) _
                      AndAlso ExactMatch(item.StockTypeID, StockTypeID) _
                      AndAlso ExactMatch(item.SupplierID, SupplierID) _
                      AndAlso ExactMatch(item.SupplierQuoteID, SupplierQuoteID) _
                      Then
              cacheItem = item
              Exit For
            End If
          Else
            ' A complete entry must have the same search text, which ApplyLinq does not receive.
            ' Each filter the entry set must equal the request, while a filter it left as Nothing
            ' accepts any request value. For example, an entry with SupplierID Nothing serves a
            ' request for SupplierID 7, and ApplyLinq narrows it; an entry with SupplierID 7 is
            ' skipped for a request with SupplierID Nothing.
            If item.DBSearchText <> DBSearchText _
              Then Continue For
            If item.BatchSize.HasValue AndAlso Not ExactMatch(item.BatchSize, BatchSize) _
              Then Continue For
            ' IsActive is a plain Boolean defaulting to False, so an entry with False serves
            ' either value, and an entry with True serves only True.
            If item.IsActive AndAlso item.IsActive <> IsActive _
              Then Continue For
            If item.ProducerID.HasValue AndAlso Not ExactMatch(item.ProducerID, ProducerID) _
              Then Continue For
            If item.ProductID.HasValue AndAlso Not ExactMatch(item.ProductID, ProductID) _
              Then Continue For
            If item.ProductTypeID.HasValue AndAlso Not ExactMatch(item.ProductTypeID, ProductTypeID) _
              Then Continue For
            If item.StockTypeID.HasValue AndAlso Not ExactMatch(item.StockTypeID, StockTypeID) _
              Then Continue For
            If item.SupplierID.HasValue AndAlso Not ExactMatch(item.SupplierID, SupplierID) _
              Then Continue For
            If item.SupplierQuoteID.HasValue AndAlso Not ExactMatch(item.SupplierQuoteID, SupplierQuoteID) _
              Then Continue For
            cacheItem = item
            Exit For
          End If
        Next
        ' No matching live entry was found, so the fresh item is filled from the database.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierPrice_List)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierPrice_List)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierPrice_List)
          conn = New DAL.Framework.Connection
          adapter = New SqlClient.SqlDataAdapter
          dt = New DataTable
          startTicks = Date.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            sqlCommand = New SqlClient.SqlCommand With {
                          .Connection = conn.Conn,
                          .CommandType = CommandType.StoredProcedure,
                          .CommandTimeout = cacheItem.QueryTimeout,
                          .CommandText = cacheItem.ProcName
                        }
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = sqlCommand
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            ' Rows beyond MaxRows are cut and IsMaxRows is set, which limits later reuse to exact
            ' matches.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
            End If
            cacheItem.MasterData = dt
            ' Only a fill that completed without throwing reaches the cache.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As System.Data.SqlClient.SqlException
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          ' A failed item is returned without ApplyLinq or the max-rows callback.
          If Not cacheItem.Success Then
            result = cacheItem
            Return result
          End If
        End If
        If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        ' Narrows the cached table to the request's filters, which matters when a broader cached
        ' entry was reused; DBSearchText is left out because it already had to match.
        result = cacheItem.ApplyLinq(BatchSize _
                                                    , IsActive _
                                                    , ProducerID _
                                                    , ProductID _
                                                    , ProductTypeID _
                                                    , StockTypeID _
                                                    , SupplierID _
                                                    , SupplierQuoteID _
                                                  )
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
      Return result
    End Function

  End Class
End Namespace
