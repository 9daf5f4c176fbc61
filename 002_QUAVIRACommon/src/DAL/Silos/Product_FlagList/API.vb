' Answers product flag list queries from an in-memory cache and falls back to a stored procedure
' when no cached entry can serve the request. Get first drops expired entries. It then scans the
' rest in order of latest expiry: a truncated entry is reused only when every parameter matches
' exactly, and a complete entry is reused when its filters are equal or looser, because ApplyLinq
' narrows the rows afterwards. On a miss it fills a DataTable, trims it to MaxRows, adds
' successful results to the shared collection and records the outcome through Finalise. The
' hourglass is hidden in an outer Finally on every exit path.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_FlagList

Public Class API

  ''' <summary>
  ''' Set once in the constructor and used only when a cache miss opens a database connection.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by every Get call on this instance, so callers can take and add entries concurrently;
  ''' entries stay until a later Get finds them expired.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Product_FlagList"

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  ''' <summary>
  ''' Booleans default to False, which the compatible-match branch treats as unrestricted. Nullable
  ''' IDs default to Nothing. The returned CacheItem is either a fresh fetch or a reused entry,
  ''' narrowed by ApplyLinq.
  ''' </summary>
  Public Function [Get](
        Optional AddedDateFrom As DateTime? = Nothing,
        Optional DBSearchText As String = Nothing,
        Optional ColourID As Int32? = Nothing,
        Optional ExciseCodeID As Int32? = Nothing,
        Optional HasStock As Boolean = False,
        Optional IsActive As Boolean = False,
        Optional IsAgency As Boolean = False,
        Optional IsAgencyOrVindies As Boolean = False,
        Optional IsBiodynamic As Boolean = False,
        Optional IsFineWine As Boolean = False,
        Optional IsNotAgencyAndNotVindies As Boolean = False,
        Optional IsNotSelection As Boolean = False,
        Optional IsOrganic As Boolean = False,
        Optional IsPending As Boolean = False,
        Optional IsSparkling As Boolean = False,
        Optional IsVegan As Boolean = False,
        Optional IsVegetarian As Boolean = False,
        Optional IsVindies As Boolean = False,
        Optional IsWebAlways As Boolean = False,
        Optional IsWebBonded As Boolean = False,
        Optional IsWebDutyPaid As Boolean = False,
        Optional IsWebIfStock As Boolean = False,
        Optional ProducerID As Int32? = Nothing,
        Optional ProductCategoryID As Int32? = Nothing,
        Optional ProductSubCategoryID As Int32? = Nothing,
        Optional ProductTagID As Int32? = Nothing,
        Optional ProductTypeID As Int32? = Nothing,
        Optional ProductVarietyID As Int32? = Nothing,
        Optional SearchRegionID As Int32? = Nothing,
        Optional SupplierID As Int32? = Nothing,
        Optional Vintage As Int32? = Nothing
      ) As CacheItem

    ' Stands for the request; it is replaced by a matching cached entry if one is found, so a
    ' MasterData of Nothing afterwards means a cache miss.
    Dim item As New CacheItem(AddedDateFrom, DBSearchText, ColourID, ExciseCodeID, HasStock, IsActive, IsAgency, IsAgencyOrVindies, IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsNotSelection, IsOrganic, IsPending, IsSparkling, IsVegan, IsVegetarian, IsVindies, IsWebAlways, IsWebBonded, IsWebDutyPaid, IsWebIfStock, ProducerID, ProductCategoryID, ProductSubCategoryID, ProductTagID, ProductTypeID, ProductVarietyID, SearchRegionID, SupplierID, Vintage)
    item.ProcName = "usp_GetProduct_FlagList"
    item.RootName = "Product_FlagList"
    item.RootDisplayName = "Product_FlagList"

    ' Stays Nothing and is passed to Finalise as is.
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try

#Region "Delete Expired CacheItems"

      ' Remove all expired items
      Dim expiryCheckTime As DateTime = Date.Now
      ' Rotates the collection once, with Count read at loop start: each entry is taken and
      ' re-added only if still unexpired. With 3 entries, one of them expired, 2 remain. If
      ' TryTake fails, AndAlso stops before e is read and nothing is added.
      For i As Integer = 1 To CacheItemList.Count
        Dim e As CacheItem = Nothing
        If CacheItemList.TryTake(e) AndAlso e.ExpiryDateTime > expiryCheckTime Then CacheItemList.Add(e)
      Next

#End Region

#Region "Get Cached Results"

      ' Get cache items starting with the newest and get the first one with all matching parameters
      For Each ci In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)

        ' A truncated entry holds only its first MaxRows rows, so narrowing it could miss rows; it
        ' is reused only when all parameters match exactly.
        If ci.IsMaxRows Then
          ' Get the first page of a previous MaxRows result
          If ci.AddedDateFrom.ExactMatch(AddedDateFrom) AndAlso
              ci.DBSearchText.ExactMatch(DBSearchText) AndAlso
              ci.ColourID.ExactMatch(ColourID) AndAlso
              ci.ExciseCodeID.ExactMatch(ExciseCodeID) AndAlso
              ci.HasStock.ExactMatch(HasStock) AndAlso
              ci.IsActive.ExactMatch(IsActive) AndAlso
              ci.IsAgency.ExactMatch(IsAgency) AndAlso
              ci.IsAgencyOrVindies.ExactMatch(IsAgencyOrVindies) AndAlso
              ci.IsBiodynamic.ExactMatch(IsBiodynamic) AndAlso
              ci.IsFineWine.ExactMatch(IsFineWine) AndAlso
              ci.IsNotAgencyAndNotVindies.ExactMatch(IsNotAgencyAndNotVindies) AndAlso
              ci.IsNotSelection.ExactMatch(IsNotSelection) AndAlso
              ci.IsOrganic.ExactMatch(IsOrganic) AndAlso
              ci.IsPending.ExactMatch(IsPending) AndAlso
              ci.IsSparkling.ExactMatch(IsSparkling) AndAlso
              ci.IsVegan.ExactMatch(IsVegan) AndAlso
              ci.IsVegetarian.ExactMatch(IsVegetarian) AndAlso
              ci.IsVindies.ExactMatch(IsVindies) AndAlso
              ci.IsWebAlways.ExactMatch(IsWebAlways) AndAlso
              ci.IsWebBonded.ExactMatch(IsWebBonded) AndAlso
              ci.IsWebDutyPaid.ExactMatch(IsWebDutyPaid) AndAlso
              ci.IsWebIfStock.ExactMatch(IsWebIfStock) AndAlso
              ci.ProducerID.ExactMatch(ProducerID) AndAlso
              ci.ProductCategoryID.ExactMatch(ProductCategoryID) AndAlso
              ci.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) AndAlso
              ci.ProductTagID.ExactMatch(ProductTagID) AndAlso
              ci.ProductTypeID.ExactMatch(ProductTypeID) AndAlso
              ci.ProductVarietyID.ExactMatch(ProductVarietyID) AndAlso
              ci.SearchRegionID.ExactMatch(SearchRegionID) AndAlso
              ci.SupplierID.ExactMatch(SupplierID) AndAlso
              ci.Vintage.ExactMatch(Vintage) Then

            ' Use this item
            item = ci
            ' Entries are ordered by latest expiry, so the first match found wins.
            Exit For

          End If

        Else
          ' Check for a compatible result
          If ci.AddedDateFrom.ExactMatch(AddedDateFrom) AndAlso
              ci.DBSearchText = DBSearchText AndAlso
              (Not ci.ColourID.HasValue OrElse ci.ColourID.ExactMatch(ColourID)) AndAlso
              (Not ci.ExciseCodeID.HasValue OrElse ci.ExciseCodeID.ExactMatch(ExciseCodeID)) AndAlso
              (Not ci.HasStock OrElse ci.HasStock = HasStock) AndAlso
              (Not ci.IsActive OrElse ci.IsActive = IsActive) AndAlso
              (Not ci.IsAgency OrElse ci.IsAgency = IsAgency) AndAlso
              (Not ci.IsAgencyOrVindies OrElse ci.IsAgencyOrVindies = IsAgencyOrVindies) AndAlso
              (Not ci.IsBiodynamic OrElse ci.IsBiodynamic = IsBiodynamic) AndAlso
              (Not ci.IsFineWine OrElse ci.IsFineWine = IsFineWine) AndAlso
              (Not ci.IsNotAgencyAndNotVindies OrElse ci.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies) AndAlso
              (Not ci.IsNotSelection OrElse ci.IsNotSelection = IsNotSelection) AndAlso
              (Not ci.IsOrganic OrElse ci.IsOrganic = IsOrganic) AndAlso
              (Not ci.IsPending OrElse ci.IsPending = IsPending) AndAlso
              (Not ci.IsSparkling OrElse ci.IsSparkling = IsSparkling) AndAlso
              (Not ci.IsVegan OrElse ci.IsVegan = IsVegan) AndAlso
              (Not ci.IsVegetarian OrElse ci.IsVegetarian = IsVegetarian) AndAlso
              (Not ci.IsVindies OrElse ci.IsVindies = IsVindies) AndAlso
              (Not ci.IsWebAlways OrElse ci.IsWebAlways = IsWebAlways) AndAlso
              (Not ci.IsWebBonded OrElse ci.IsWebBonded = IsWebBonded) AndAlso
              (Not ci.IsWebDutyPaid OrElse ci.IsWebDutyPaid = IsWebDutyPaid) AndAlso
              (Not ci.IsWebIfStock OrElse ci.IsWebIfStock = IsWebIfStock) AndAlso
              (Not ci.ProducerID.HasValue OrElse ci.ProducerID.ExactMatch(ProducerID)) AndAlso
              (Not ci.ProductCategoryID.HasValue OrElse ci.ProductCategoryID.ExactMatch(ProductCategoryID)) AndAlso
              (Not ci.ProductSubCategoryID.HasValue OrElse ci.ProductSubCategoryID.ExactMatch(ProductSubCategoryID)) AndAlso
              ci.ProductTagID.ExactMatch(ProductTagID) AndAlso
              (Not ci.ProductTypeID.HasValue OrElse ci.ProductTypeID.ExactMatch(ProductTypeID)) AndAlso
              ci.ProductVarietyID.ExactMatch(ProductVarietyID) AndAlso
              ci.SearchRegionID.ExactMatch(SearchRegionID) AndAlso
              ci.SupplierID.ExactMatch(SupplierID) AndAlso
              (Not ci.Vintage.HasValue OrElse ci.Vintage.ExactMatch(Vintage)) Then

            ' Use this item
            item = ci
            ' Reached when the entry's filters are no narrower than the request. For example, a
            ' cached ColourID of Nothing passes a request for ColourID 5, and ApplyLinq then keeps
            ' colour 5 only. AddedDateFrom, DBSearchText, ProductTagID, ProductVarietyID,
            ' SearchRegionID and SupplierID must match outright, because ApplyLinq cannot filter
            ' by them.
            Exit For

          End If
        End If
      Next


#End Region

      ' Cached entries always have MasterData set, because it is assigned before the Add, so
      ' Nothing here means no entry was reused.
      If item.MasterData Is Nothing Then
        ' Uses the current time in ticks as the ID that CacheExists looks up.
        item.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry and row cap are looked up per procedure on every miss.
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_FlagList)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_FlagList)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_FlagList)

        Using conn As New Connection, adapter As New SqlDataAdapter
          Dim cmd As SqlCommand
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks
          item.Parameters = item.SQLParameters

          Try

            ' Show an hourglass.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception carrying the connection error, which the general
            ' Catch records through Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            ' Initialise the SqlCommand.
            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
            cmd.Parameters.AddRange(item.SQLParameters.ToArray())
            adapter.SelectCommand = cmd

            ' Make the DataTable load data as efficiently as possible (this helps with very large DataTables).
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim TotalRows As Integer = dt.Rows.Count
            ' With MaxRows 1000, 1500 rows keeps the first 1000 and sets IsMaxRows, while exactly
            ' 1000 rows is not flagged. CopyToDataTable throws on an empty sequence, so a MaxRows
            ' of 0 ends in the general Catch.
            If TotalRows > item.MaxRows Then
              item.IsMaxRows = True
              dt = (From row In dt Take item.MaxRows).CopyToDataTable
            End If
            item.MasterData = dt

            ' Only fetches that reach this point are cached; an exception skips the Add, so
            ' failures are retried on the next call.
            CacheItemList.Add(item)

            ' startTicks was taken before the connection opened, so the timing includes the open,
            ' the fill and any truncation.
            item.Finalise(webUserName, startTicks)

          Catch e As SqlException

            ' A data exception occurred.
            item.Finalise(webUserName, startTicks, exception:=e)

          Catch e As Exception

            ' A general exception occurred.
            item.Finalise(webUserName, startTicks, exception:=e)

          Finally

            ' Closes the connection on success and on failure, before Using disposes it.
            conn.CloseConn()
          End Try

        End Using


        ' A failed fetch is returned without ApplyLinq or the MaxRows callback, carrying whatever
        ' Finalise recorded.
        If Not item.Success Then Return item

      End If

      ' Fires for truncated results, whether freshly fetched or reused from the cache.
      If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

      ' Passes only the filters that the compatible-match branch lets a cached entry leave looser.
      ' For a fresh fetch, the same filters were already sent to the procedure.
      Return item.ApplyLinq(ColourID, ExciseCodeID, HasStock, IsActive, IsAgency, IsAgencyOrVindies,
                            IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsNotSelection,
                            IsOrganic, IsPending, IsSparkling, IsVegan, IsVegetarian, IsVindies,
                            IsWebAlways, IsWebBonded, IsWebDutyPaid, IsWebIfStock, ProducerID,
                            ProductCategoryID, ProductSubCategoryID, ProductTypeID, Vintage)
    Finally
      ' Runs on every exit, including the early return and cache hits where the hourglass was
      ' never shown; the null-conditional call does nothing when no handler is set.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

Public Class CacheExpiry

End Class

End Namespace
