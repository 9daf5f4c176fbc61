' Serves filtered product price lists from an in-memory cache and calls the list stored procedure
' only when no cached result can answer the request. Get builds a CacheItem from its 21 arguments
' and drops expired entries. It then scans live entries, latest expiry first, for one whose data
' covers the request; on a miss it fills a DataTable, cuts it to the configured row limit and adds
' it to CacheItemList. Either way, ApplyLinq narrows the chosen item by the request's filters, so
' a broader cached result can serve narrower requests.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice_List
  Public Class API

#Region " Constants and Declarations "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared between Get calls on this instance; entries leave it only through the expiry pass at
    ''' the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductPrice_List"

#End Region

#Region " Properties "

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs
        ' are the tick count at fill time.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#Region " Methods "

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientTypeID As Integer? = Nothing, Optional IsAgency As Boolean = False, Optional IsAgencyOrVindies As Boolean = False, Optional IsBiodynamic As Boolean = False, Optional IsFineWine As Boolean = False, Optional IsNotAgencyAndNotVindies As Boolean = False, Optional IsOrganic As Boolean = False, Optional IsSparkling As Boolean = False, Optional IsVegan As Boolean = False, Optional IsVegetarian As Boolean = False, Optional IsVindies As Boolean = False, Optional ProducerID As Integer? = Nothing, Optional ProductCategoryID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional StockTypeID As Integer? = Nothing, Optional FilterSupplierID As Integer? = Nothing, Optional MaxProductStrength As Decimal? = Nothing, Optional MinProductStrength As Decimal? = Nothing) As CacheItem
      ' The new item carries the request's arguments and is used only if no cached entry matches;
      ' its SQLParameters are what the procedure receives.
      Dim cacheitem As New CacheItem(DBSearchText, ClientTypeID, IsAgency, IsAgencyOrVindies, IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsOrganic, IsSparkling, IsVegan, IsVegetarian, IsVindies, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, StockTypeID, FilterSupplierID, MaxProductStrength, MinProductStrength)
      With cacheitem
        .ProcName = "usp_GetProductPrice_List"
        .RootName = "ProductPrice_List"
        .RootDisplayName = "ProductPrice_List"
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
          ' A truncated result lacks the rows beyond the limit, so it can't be narrowed locally;
          ' it is reused only when every one of the 21 arguments passes ExactMatch.
          If cache.IsMaxRows Then
            If cache.DBSearchText.ExactMatch(DBSearchText) _
                AndAlso cache.ClientTypeID.ExactMatch(ClientTypeID) _
                AndAlso cache.IsAgency.ExactMatch(IsAgency) _
                AndAlso cache.IsAgencyOrVindies.ExactMatch(IsAgencyOrVindies) _
                AndAlso cache.IsBiodynamic.ExactMatch(IsBiodynamic) _
                AndAlso cache.IsFineWine.ExactMatch(IsFineWine) _
                AndAlso cache.IsNotAgencyAndNotVindies.ExactMatch(IsNotAgencyAndNotVindies) _
                AndAlso cache.IsOrganic.ExactMatch(IsOrganic) _
                AndAlso cache.IsSparkling.ExactMatch(IsSparkling) _
                AndAlso cache.IsVegan.ExactMatch(IsVegan) _
                AndAlso cache.IsVegetarian.ExactMatch(IsVegetarian) _
                AndAlso cache.IsVindies.ExactMatch(IsVindies) _
                AndAlso cache.ProducerID.ExactMatch(ProducerID) _
                AndAlso cache.ProductCategoryID.ExactMatch(ProductCategoryID) _
                AndAlso cache.ProductID.ExactMatch(ProductID) _
                AndAlso cache.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) _
                AndAlso cache.ProductTypeID.ExactMatch(ProductTypeID) _
                AndAlso cache.StockTypeID.ExactMatch(StockTypeID) _
                AndAlso cache.FilterSupplierID.ExactMatch(FilterSupplierID) _
                AndAlso cache.MaxProductStrength.ExactMatch(MaxProductStrength) _
                AndAlso cache.MinProductStrength.ExactMatch(MinProductStrength) _
            Then
              cacheitem = cache : Exit For
            End If
          Else
            ' A complete result is reused when the search text is equal (VB string equality treats
            ' Nothing and an empty string alike) and each filter the cached fill applied matches
            ' the request; filters the fill left open accept any requested value, because
            ' ApplyLinq narrows afterwards.
            If cache.DBSearchText = DBSearchText Then
              If cache.ClientTypeID.HasValue AndAlso Not cache.ClientTypeID.ExactMatch(ClientTypeID) Then
                Continue For
              ElseIf cache.IsAgency AndAlso Not cache.IsAgency = IsAgency Then
                Continue For
              ElseIf cache.IsAgencyOrVindies AndAlso Not cache.IsAgencyOrVindies = IsAgencyOrVindies Then
                Continue For
              ElseIf cache.IsBiodynamic AndAlso Not cache.IsBiodynamic = IsBiodynamic Then
                Continue For
              ElseIf cache.IsFineWine AndAlso Not cache.IsFineWine = IsFineWine Then
                Continue For
              ElseIf cache.IsNotAgencyAndNotVindies AndAlso Not cache.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies Then
                Continue For
              ElseIf cache.IsOrganic AndAlso Not cache.IsOrganic = IsOrganic Then
                Continue For
              ElseIf cache.IsSparkling AndAlso Not cache.IsSparkling = IsSparkling Then
                Continue For
              ElseIf cache.IsVegan AndAlso Not cache.IsVegan = IsVegan Then
                Continue For
              ElseIf cache.IsVegetarian AndAlso Not cache.IsVegetarian = IsVegetarian Then
                Continue For
              ElseIf cache.IsVindies AndAlso Not cache.IsVindies = IsVindies Then
                Continue For
              ElseIf cache.ProducerID.HasValue AndAlso Not cache.ProducerID.ExactMatch(ProducerID) Then
                Continue For
              ElseIf cache.ProductCategoryID.HasValue AndAlso Not cache.ProductCategoryID.ExactMatch(ProductCategoryID) Then
                Continue For
              ElseIf cache.ProductID.HasValue AndAlso Not cache.ProductID.ExactMatch(ProductID) Then
                Continue For
              ElseIf cache.ProductSubCategoryID.HasValue AndAlso Not cache.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) Then
                Continue For
              ElseIf cache.ProductTypeID.HasValue AndAlso Not cache.ProductTypeID.ExactMatch(ProductTypeID) Then
                Continue For
              ElseIf cache.StockTypeID.HasValue AndAlso Not cache.StockTypeID.ExactMatch(StockTypeID) Then
                Continue For
              ElseIf Not cache.FilterSupplierID.ExactMatch(FilterSupplierID) Then
                Continue For
              ElseIf Not cache.MaxProductStrength.ExactMatch(MaxProductStrength) Then
                Continue For
              ElseIf Not cache.MinProductStrength.ExactMatch(MinProductStrength) Then
                Continue For
              End If
              ' Reached only when no filter check skipped the entry.
              cacheitem = cache : Exit For
            End If
          End If
        Next
        'run the stored procedure and fill the cache
        If cacheitem.MasterData Is Nothing Then
          With cacheitem
            ' The tick count at fill time becomes the ID that CacheExists looks up.
            .CacheItemID = Date.Now.Ticks
            .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductPrice_List)
            .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductPrice_List)
            .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductPrice_List)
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
          If Not cacheitem.Success Then Return cacheitem
        End If
        'return either a new cache item or an existing cache item
        If cacheitem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheitem)
        ' ApplyLinq gets only the 17 arguments it can apply to cached rows; search text, supplier
        ' and strength bounds were settled by the match above or by the fill.
        Return cacheitem.ApplyLinq(ClientTypeID, IsAgency, IsAgencyOrVindies, IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsOrganic, IsSparkling, IsVegan, IsVegetarian, IsVindies, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, StockTypeID)
      Finally
        ' Runs on every exit, including cache hits and failed fills.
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
