' Returns product list results filtered by many optional criteria, reusing a cached DataTable when
' a stored entry can answer the request and otherwise running the list procedure. Get builds a
' CacheItem from every argument, purges expired entries from the shared CacheItemList, then scans
' the rest from latest expiry down for a compatible entry. Capped results must match every
' argument, while uncapped ones may be broader on the filters that ApplyLinq narrows afterwards.
' On a miss it loads and caps the rows, adds the item to the cache and finalises it; successful
' results then pass through ApplyLinq before being returned.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_List
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; each entry carries the arguments it was loaded
    ''' with, which the matching scan compares against the request.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_List"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (CacheItemList.Where(Function(item) _
                                      item.CacheItemID = id).Any())
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Boolean arguments have no unset state: Nothing gives False, so an omitted flag and an
    ''' explicit False make the same request, while nullable IDs use Nothing for no value.
    ''' </summary>
    Public Function [Get](
Optional ByVal AddedDateFrom? As DateTime = Nothing,
Optional ByVal DBSearchText As String = Nothing,
Optional ByVal ColourID? As Integer = Nothing,
Optional ByVal ExciseCodeID? As Integer = Nothing,
Optional ByVal IsActive As Boolean = Nothing,
Optional ByVal IsBiodynamic As Boolean = Nothing,
Optional ByVal IsFineWine As Boolean = Nothing,
Optional ByVal IsOrganic As Boolean = Nothing,
Optional ByVal IsSparkling As Boolean = Nothing,
Optional ByVal ProducerID? As Integer = Nothing,
Optional ByVal ProductCategoryID? As Integer = Nothing,
Optional ByVal ProductSubCategoryID? As Integer = Nothing,
Optional ByVal ProductTagID? As Integer = Nothing,
Optional ByVal ProductTypeID? As Integer = Nothing,
Optional ByVal ProductVarietyID? As Integer = Nothing,
Optional ByVal SearchRegionID? As Integer = Nothing,
Optional ByVal SupplierID? As Integer = Nothing,
Optional ByVal Vintage? As Integer = Nothing,
Optional ByVal IsAgency As Boolean = Nothing,
Optional ByVal IsPending As Boolean = Nothing,
Optional ByVal IsVegan As Boolean = Nothing,
Optional ByVal IsVegetarian As Boolean = Nothing,
Optional ByVal IsVindies As Boolean = Nothing,
Optional ByVal IsWebAlways As Boolean = Nothing,
Optional ByVal IsWebIfStock As Boolean = Nothing,
Optional ByVal IsAgencyOrVindies As Boolean = Nothing,
Optional ByVal IsNotAgencyAndNotVindies As Boolean = Nothing,
Optional ByVal IsWebBonded As Boolean = Nothing,
Optional ByVal IsWebDutyPaid As Boolean = Nothing,
Optional ByVal IsUserProduct As Boolean = Nothing,
Optional ByVal MaxProductStrength? As Decimal = Nothing,
Optional ByVal MinProductStrength? As Decimal = Nothing
                 ) As CacheItem

      ' The request arguments are stored on the new item; if no cached entry matches, this item is
      ' the one loaded and cached.
      Dim cacheItem As New CacheItem(AddedDateFrom, DBSearchText, ColourID, ExciseCodeID, IsActive, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductSubCategoryID, ProductTagID, ProductTypeID, ProductVarietyID, SearchRegionID, SupplierID, Vintage, IsAgency, IsPending, IsVegan, IsVegetarian, IsVindies, IsWebAlways, IsWebIfStock, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsWebBonded, IsWebDutyPaid, IsUserProduct, MaxProductStrength, MinProductStrength)

      With cacheItem
        .ProcName = "usp_GetProduct_List"
        .RootName = "Product_List"
        .RootDisplayName = "Product_List"
      End With

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        Dim taken As CacheItem = Nothing
        ' Each entry is taken once and only unexpired ones are put back. The loop bound is read
        ' once, so the pass stops after the original count.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(taken) Then
            If taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
          End If
        Next

        ' Entries with the latest expiry are tried first, so the freshest compatible entry wins.
        ' If none matches, cacheItem keeps the new, empty item.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A capped entry holds only its first MaxRows rows, so it cannot stand in for a
          ' different request, and every argument must pass ExactMatch.
          If item.IsMaxRows Then
            If ExactMatch(item.AddedDateFrom, AddedDateFrom) AndAlso
           ExactMatch(item.DBSearchText, DBSearchText) AndAlso
           ExactMatch(item.ColourID, ColourID) AndAlso
           ExactMatch(item.ExciseCodeID, ExciseCodeID) AndAlso
           ExactMatch(item.IsActive, IsActive) AndAlso
           ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
           ExactMatch(item.IsFineWine, IsFineWine) AndAlso
           ExactMatch(item.IsOrganic, IsOrganic) AndAlso
           ExactMatch(item.IsSparkling, IsSparkling) AndAlso
           ExactMatch(item.ProducerID, ProducerID) AndAlso
           ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
           ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
           ExactMatch(item.ProductTagID, ProductTagID) AndAlso
           ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
           ExactMatch(item.ProductVarietyID, ProductVarietyID) AndAlso
           ExactMatch(item.SearchRegionID, SearchRegionID) AndAlso
           ExactMatch(item.SupplierID, SupplierID) AndAlso
           ExactMatch(item.Vintage, Vintage) AndAlso
           ExactMatch(item.IsAgency, IsAgency) AndAlso
           ExactMatch(item.IsPending, IsPending) AndAlso
           ExactMatch(item.IsVegan, IsVegan) AndAlso
           ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
           ExactMatch(item.IsVindies, IsVindies) AndAlso
           ExactMatch(item.IsWebAlways, IsWebAlways) AndAlso
           ExactMatch(item.IsWebIfStock, IsWebIfStock) AndAlso
           ExactMatch(item.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso
           ExactMatch(item.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso
           ExactMatch(item.IsWebBonded, IsWebBonded) AndAlso
           ExactMatch(item.IsWebDutyPaid, IsWebDutyPaid) AndAlso
           ExactMatch(item.IsUserProduct, IsUserProduct) AndAlso
           ExactMatch(item.MaxProductStrength, MaxProductStrength) AndAlso
           ExactMatch(item.MinProductStrength, MinProductStrength) Then
              ' cacheItem now refers to the stored entry, so its MasterData is set and the load
              ' below is skipped.
              cacheItem = item
              Exit For
            End If
          Else
            ' An uncapped entry may hold more rows than asked for. A filter the entry was loaded
            ' with must equal the request, but where the entry has no value for it (a Nothing ID
            ' or a False flag), any request value is accepted and ApplyLinq narrows later. Search
            ' text, added date, tag, variety, region, supplier and strengths are not passed to
            ' ApplyLinq, so they are compared exactly. The plain = on search text treats Nothing
            ' and an empty string as equal.
            If ExactMatch(item.AddedDateFrom, AddedDateFrom) AndAlso
             item.DBSearchText = DBSearchText AndAlso
             If(item.ColourID.HasValue, ExactMatch(item.ColourID, ColourID), True) AndAlso
             If(item.ExciseCodeID.HasValue, ExactMatch(item.ExciseCodeID, ExciseCodeID), True) AndAlso
             If(item.IsActive, item.IsActive = IsActive, True) AndAlso
             If(item.IsBiodynamic, item.IsBiodynamic = IsBiodynamic, True) AndAlso
             If(item.IsFineWine, item.IsFineWine = IsFineWine, True) AndAlso
             If(item.IsOrganic, item.IsOrganic = IsOrganic, True) AndAlso
             If(item.IsSparkling, item.IsSparkling = IsSparkling, True) AndAlso
             If(item.ProducerID.HasValue, ExactMatch(item.ProducerID, ProducerID), True) AndAlso
             If(item.ProductCategoryID.HasValue, ExactMatch(item.ProductCategoryID, ProductCategoryID), True) AndAlso
             If(item.ProductSubCategoryID.HasValue, ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID), True) AndAlso
             ExactMatch(item.ProductTagID, ProductTagID) AndAlso
             If(item.ProductTypeID.HasValue, ExactMatch(item.ProductTypeID, ProductTypeID), True) AndAlso
             ExactMatch(item.ProductVarietyID, ProductVarietyID) AndAlso
             ExactMatch(item.SearchRegionID, SearchRegionID) AndAlso
             ExactMatch(item.SupplierID, SupplierID) AndAlso
             If(item.Vintage.HasValue, ExactMatch(item.Vintage, Vintage), True) AndAlso
             If(item.IsAgency, item.IsAgency = IsAgency, True) AndAlso
             If(item.IsPending, item.IsPending = IsPending, True) AndAlso
             If(item.IsVegan, item.IsVegan = IsVegan, True) AndAlso
             If(item.IsVegetarian, item.IsVegetarian = IsVegetarian, True) AndAlso
             If(item.IsVindies, item.IsVindies = IsVindies, True) AndAlso
             If(item.IsWebAlways, item.IsWebAlways = IsWebAlways, True) AndAlso
             If(item.IsWebIfStock, item.IsWebIfStock = IsWebIfStock, True) AndAlso
             If(item.IsAgencyOrVindies, item.IsAgencyOrVindies = IsAgencyOrVindies, True) AndAlso
             If(item.IsNotAgencyAndNotVindies, item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies, True) AndAlso
             If(item.IsWebBonded, item.IsWebBonded = IsWebBonded, True) AndAlso
             If(item.IsWebDutyPaid, item.IsWebDutyPaid = IsWebDutyPaid, True) AndAlso
             If(item.IsUserProduct, item.IsUserProduct = IsUserProduct, True) AndAlso
             ExactMatch(item.MaxProductStrength, MaxProductStrength) AndAlso
             ExactMatch(item.MinProductStrength, MinProductStrength) Then
              ' Example: an entry loaded with ProducerID Nothing and IsOrganic True is reused for
              ' a request with ProducerID 12 and IsOrganic True, but not for one with IsOrganic
              ' False.
              cacheItem = item
              Exit For
            End If
          End If

        Next

        ' Only the newly built item lacks MasterData, since entries enter the cache after it is
        ' set, so this branch runs on a miss.
        If cacheItem.MasterData Is Nothing Then

          cacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry and row cap come per procedure from the data layer.
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_List)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_List)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_List)

          Dim conn As New Connection()
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }

            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 200 and 350 rows, the entry keeps 200 rows and is marked
            ' capped, which limits its later reuse to identical requests. MaxRows 0 keeps only the
            ' schema.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
            End If

            cacheItem.MasterData = dt
            ' A failure before this Add leaves nothing cached, so the next identical request
            ' queries again.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(webUserName, startTicks)

          Catch ex As SqlClient.SqlException
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' Failures return here without ApplyLinq or the max-rows handler.
          If Not cacheItem.Success Then Return cacheItem

        End If

        ' This also runs for a reused capped entry.
        If cacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        ' Narrows the rows to the request's flags and IDs. This is the step that lets a broader
        ' uncapped entry serve a narrower request, and it runs on fresh loads too.
        Return cacheItem.ApplyLinq(ColourID, ExciseCodeID, IsActive, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductSubCategoryID, ProductTypeID, Vintage, IsAgency, IsPending, IsVegan, IsVegetarian, IsVindies, IsWebAlways, IsWebIfStock, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsWebBonded, IsWebDutyPaid, IsUserProduct)

      Finally
        ' Hides the hourglass on every exit, cache hits included.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

End Namespace
