' Serves the duty-paid location stock list, filtered by search text and many optional flags and
' IDs, through an in-process cache in front of usp_GetMovement_LocationStock_DutyPaidList. Get
' drops expired entries and then looks for a reusable one. A truncated entry is reused only on an
' exact match of every argument, while an untruncated one is reused when the filters it was loaded
' with fit the request. On a miss Get loads the procedure's rows, caps them at MaxRows and caches
' the entry. Each successful path ends in ApplyLinq with the current request's filters, which is
' what lets a broader cached set serve a narrower request.
Namespace DAL.Silos.Movement_LocationStock_DutyPaidList
Public Class API

  ''' <summary>
  ''' Connection details used by every database load in Get, fixed at construction.
  ''' </summary>
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Shared store swept and searched by Get. Its default ConcurrentQueue backing makes TryTake
  ''' remove from the front and Add append at the end.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Movement_LocationStock_DutyPaidList"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' As the Default property it is reached as api(id). It returns True when any cached entry
      ' has that ID, scanning all of them.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property


#Region "Cache Management, Data Entity Retrieval"

  ''' <summary>
  ''' Retrieve the Movement_LocationStock_DutyPaidList list.
  ''' </summary>
  Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal ColourID? As Integer = Nothing, Optional ByVal HasStock As Boolean = Nothing, Optional ByVal IsActive As Boolean = Nothing, Optional ByVal IsAgency As Boolean = Nothing, Optional ByVal IsAgencyOrVindies As Boolean = Nothing, Optional ByVal IsBiodynamic As Boolean = Nothing, Optional ByVal IsFineWine As Boolean = Nothing, Optional ByVal IsNotAgencyAndNotVindies As Boolean = Nothing, Optional ByVal IsOrganic As Boolean = Nothing, Optional ByVal IsSparkling As Boolean = Nothing, Optional ByVal IsVegan As Boolean = Nothing, Optional ByVal IsVegetarian As Boolean = Nothing, Optional ByVal IsVindies As Boolean = Nothing, Optional ByVal LocationID? As Integer = Nothing, Optional ByVal ProductCategoryID? As Integer = Nothing, Optional ByVal ProductID? As Integer = Nothing, Optional ByVal ProductSubCategoryID? As Integer = Nothing, Optional ByVal ProductTagID? As Integer = Nothing, Optional ByVal ProductTypeID? As Integer = Nothing, Optional ByVal ProductVarietyID? As Integer = Nothing, Optional ByVal RegionID? As Integer = Nothing, Optional ByVal SupplierID? As Integer = Nothing, Optional ByVal ProducerID? As Integer = Nothing) As CacheItem
    ' New entry keyed by every argument. Optional Boolean parameters default to False, so an
    ' omitted flag and an explicit False make the same request.
    Dim result As New CacheItem(DBSearchText, ColourID, HasStock, IsActive, IsAgency, IsAgencyOrVindies, IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsOrganic, IsSparkling, IsVegan, IsVegetarian, IsVindies, LocationID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTagID, ProductTypeID, ProductVarietyID, RegionID, SupplierID, ProducerID)

    result.ProcName = "usp_GetMovement_LocationStock_DutyPaidList"
    result.RootName = "Movement_LocationStock_DutyPaidList"
    result.RootDisplayName = "Movement_LocationStock_DutyPaidList"
    Dim webUserName As String = Nothing

    ' Recorded on every call, whether it is a hit or a miss.
    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' Evict expired cache items.
      For i As Integer = 1 To CacheItemList.Count
        ' The loop bound is evaluated once on entry. An entry is put back only if TryTake
        ' succeeded and its ExpiryDateTime is still after now. A failed TryTake does not end the
        ' loop; it only uses up an iteration.
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then
          CacheItemList.Add(expiredItem)
        End If
      Next

      ' Attempt to retrieve existing latest cache item.
      For Each item In CacheItemList.OrderByDescending(Function(city) city.ExpiryDateTime)
        ' Truncated entries hold only the first MaxRows rows of their own query, so they are
        ' reused only when every argument matches exactly. A truncated entry that differs in
        ' anything is passed over by the ElseIf, and entries are tried from latest expiry down.
        If item.IsMaxRows _
        AndAlso (
          Common.Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.HasStock, HasStock) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsAgency, IsAgency) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.IsVindies, IsVindies) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductVarietyID, ProductVarietyID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.RegionID, RegionID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) AndAlso
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID)
          ) Then
          result = item
          Exit For
        ElseIf Not item.IsMaxRows Then
          ' Untruncated entries hold every row for their own filters. VB string equality treats
          ' Nothing and an empty string as equal here. Each check below rejects the entry only
          ' when the entry was loaded with that filter (a value present or a flag True) and the
          ' request differs. A filter the entry lacks is left to ApplyLinq.
          If item.DBSearchText = DBSearchText Then
            If item.ColourID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then
              Continue For
            End If
            ' Example: an entry loaded with HasStock False holds stocked and unstocked rows, so it
            ' serves a request with either value. One loaded with True serves only requests with
            ' True.
            If item.HasStock AndAlso Not item.HasStock = HasStock Then
              Continue For
            End If
            If item.IsActive AndAlso Not item.IsActive = IsActive Then
              Continue For
            End If
            If item.IsAgency AndAlso Not item.IsAgency = IsAgency Then
              Continue For
            End If
            If item.IsAgencyOrVindies AndAlso Not item.IsAgencyOrVindies = IsAgencyOrVindies Then
              Continue For
            End If
            If item.IsBiodynamic AndAlso Not item.IsBiodynamic = IsBiodynamic Then
              Continue For
            End If
            If item.IsFineWine AndAlso Not item.IsFineWine = IsFineWine Then
              Continue For
            End If
            If item.IsNotAgencyAndNotVindies AndAlso Not item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies Then
              Continue For
            End If
            If item.IsOrganic AndAlso Not item.IsOrganic = IsOrganic Then
              Continue For
            End If
            If item.IsSparkling AndAlso Not item.IsSparkling = IsSparkling Then
              Continue For
            End If
            If item.IsVegan AndAlso Not item.IsVegan = IsVegan Then
              Continue For
            End If
            If item.IsVegetarian AndAlso Not item.IsVegetarian = IsVegetarian Then
              Continue For
            End If
            If item.IsVindies AndAlso Not item.IsVindies = IsVindies Then
              Continue For
            End If
            ' Example: for an entry loaded with LocationID 3 and no other filters, a request for
            ' LocationID 3 and ProductID 12 passes here, and also passes the ProductID check
            ' because the entry has no ProductID.
            If item.LocationID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
              Continue For
            End If
            If item.ProductCategoryID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then
              Continue For
            End If
            If item.ProductID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
              Continue For
            End If
            If item.ProductSubCategoryID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then
              Continue For
            End If
            ' ProductTagID, ProductVarietyID, RegionID and SupplierID are compared exactly even
            ' when the entry lacks them. None of them is passed to ApplyLinq, so the entry must
            ' have been loaded with the same values.
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTagID, ProductTagID) Then
              Continue For
            End If
            If item.ProductTypeID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
              Continue For
            End If
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductVarietyID, ProductVarietyID) Then
              Continue For
            End If
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.RegionID, RegionID) Then
              Continue For
            End If
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
              Continue For
            End If
            If item.ProducerID.HasValue AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then
              Continue For
            End If
            ' The first compatible entry in latest-expiry order wins.
            result = item
            Exit For
          End If
        End If
      Next

      ' Retrieve from the DB if required.
      If result.MasterData Is Nothing Then
        ' Ticks serve as the cache id. Two loads in the same tick would share an id, and CacheExists
        ' still reports True for it.
        result.CacheItemID = DateTime.Now.Ticks

        ' Timeout, expiry minutes and row cap are looked up per procedure, so each entry keeps the
        ' settings that were in force when it was loaded.
        result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_LocationStock_DutyPaidList)
        result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_LocationStock_DutyPaidList)
        result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_LocationStock_DutyPaidList)

        ' Using disposes the connection and the adapter, and the inner Finally also closes the
        ' connection explicitly.
        Using conn As New Framework.Connection, adapter As New SqlClient.SqlDataAdapter
          Dim cmd As SqlClient.SqlCommand
          Dim dt As New DataTable

          ' Start time handed to Finalise on success and on both failure paths.
          Dim startTicks As Long = DateTime.Now.Ticks

          ' The getter builds a fresh list on each read, so these stored parameters are not the
          ' objects added to the command. An SqlParameter can belong to only one
          ' SqlParameterCollection.
          result.Parameters = result.SQLParameters

          Try
            ' Invoked only on a cache miss, while the hide callback runs on every call.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception carrying ConnectionError, which is routed to
            ' Finalise by the general Catch.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = result.QueryTimeout

            ' Add parameters, ready to execute.
            cmd.CommandText = result.ProcName

            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

            '' Execute query.
            adapter.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill, and
            ' EndLoadData restores them.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Trim the number of rows to the maximum specified, otherwise the system could run out of memory!
            If dt.Rows.Count > result.MaxRows Then
              ' Example: with MaxRows 500 and 620 rows, the first 500 are kept and the entry is
              ' marked truncated, so only exact requests can reuse it later. With MaxRows 0, the
              ' entry keeps an empty copy of the schema, because CopyToDataTable throws on an
              ' empty sequence.
              result.IsMaxRows = True
              dt = If(result.MaxRows > 0, dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable, dt.Clone())
            End If

            ' Set before caching, so a cached entry found later already has MasterData and skips
            ' this branch.
            result.MasterData = dt

            ' Add the master data to the cache store.
            CacheItemList.Add(result)

            ' Finalise data access operation.
            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            ' SQL errors go in Finalise's fifth argument and others in its fourth, and neither is
            ' rethrown. An exception from the open, Fill or trimming steps keeps the entry out of
            ' the cache.
            result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
          End Try
        End Using

        ' A failed load returns the entry directly, without the max-rows callback or ApplyLinq.
        If Not result.Success Then
          Return result
        End If
      End If

      If result.IsMaxRows Then
        ' Raised for truncated entries, whether freshly loaded or cached.
        Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      End If

      ' Receives this call's filter values rather than the entry's, so a broader entry chosen
      ' above is narrowed to the request. DBSearchText and the four exactly matched IDs are not
      ' among the arguments.
      Return result.ApplyLinq(ColourID, HasStock, IsActive, IsAgency, IsAgencyOrVindies, IsBiodynamic, IsFineWine, IsNotAgencyAndNotVindies, IsOrganic, IsSparkling, IsVegan, IsVegetarian, IsVindies, LocationID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, ProducerID)
    Finally
      ' Runs on every exit path, including the early return and any exception.
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class
End Namespace
