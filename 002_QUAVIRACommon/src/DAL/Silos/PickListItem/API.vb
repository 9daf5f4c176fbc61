' Reads pick-list items through a stored procedure, keeping earlier results in an in-memory cache,
' and saves one item through another procedure. Get first drops expired cache entries, then looks
' for a cached result that can serve the request; only when none matches does it run
' usp_GetPickListItem and add the new result to the cache. Either way, the request's filters are
' applied in memory by ApplyLinq on the chosen item. Save runs usp_SavePickListItem, reads the
' item ID back from an InputOutput parameter, and always clears the list on
' RENNONOR.DataLayer.PickListItem afterwards. Both methods stamp RENNONOR.LastActivityDateTime and
' run inside the hourglass callbacks.
Option Explicit On

Imports QUAVIRA.Common.DAL.Constants
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PickListItem
Public Class API

  ''' <summary>
  ''' Connection details used for every OpenConn call in Get and Save.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Get replaces this collection on every call rather than pruning it in place, so code holding
  ''' the old instance keeps a stale view.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  
  Friend Property CacheName As String = "PickListItem"

  Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

#Region "CONSTRUCTORS"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "FUNCTIONS"

  ''' <summary>
  ''' Returns either a failed item with Success False and no filtering applied, or the result of
  ''' ApplyLinq on a cached or freshly queried item. Boolean filters default to False and ID filters
  ''' to Nothing.
  ''' </summary>
  Public Function [Get](
                      Optional DBSearchText As String = Nothing,
                      Optional HasStock As Boolean = False,
                      Optional IsBiodynamic As Boolean = False,
                      Optional IsFineWine As Boolean = False,
                      Optional IsNotZero As Boolean = False,
                      Optional IsOrganic As Boolean = False,
                      Optional IsSparkling As Boolean = False,
                      Optional PickListID As Int32? = Nothing,
                      Optional ProductCategoryID As Int32? = Nothing,
                      Optional ProductID As Int32? = Nothing,
                      Optional ProductSubCategoryID As Int32? = Nothing,
                      Optional ProductTypeID As Int32? = Nothing,
                      Optional IsVegan As Boolean = False,
                      Optional IsVegetarian As Boolean = False) As CacheItem

    ' Starts as a fresh item with no MasterData; a matching cached item replaces it in the loop
    ' below.
    Dim NewItem As CacheItem = New CacheItem(DBSearchText, HasStock, IsBiodynamic, IsFineWine, IsNotZero, IsOrganic, IsSparkling, PickListID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, IsVegan, IsVegetarian)
    With NewItem
      .ProcName = "usp_GetPickListItem"
      .RootName = "PickListItem"
      .RootDisplayName = "PickListItem"
    End With
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Keeps only entries whose ExpiryDateTime is still in the future: an entry expiring at 10:05
      ' survives a call at 10:04 and is dropped at 10:06.
      CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)(New Concurrent.ConcurrentQueue(Of CacheItem)(CacheItemList.Where(Function(item) item.ExpiryDateTime > DateTime.Now)))
      ' Latest expiry first, so the most recently created matching entry wins.
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' Truncated results can serve only the identical request, because filtering already-cut
        ' rows could miss rows that were dropped.
        If cachedItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.HasStock, New Boolean?(HasStock)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsBiodynamic, New Boolean?(IsBiodynamic)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsFineWine, New Boolean?(IsFineWine)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsNotZero, New Boolean?(IsNotZero)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsOrganic, New Boolean?(IsOrganic)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsSparkling, New Boolean?(IsSparkling)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.PickListID, PickListID) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.ProductCategoryID, ProductCategoryID) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.ProductSubCategoryID, ProductSubCategoryID) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.ProductTypeID, ProductTypeID) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsVegan, New Boolean?(IsVegan)) AndAlso
            GeneralHelpers.ExactMatch(cachedItem.IsVegetarian, New Boolean?(IsVegetarian)) Then
            NewItem = cachedItem
            Exit For
          End If
        Else
          ' A complete result can serve any request at least as narrow as its own. A cached flag
          ' of False or an ID of Nothing means no filter was applied, so it matches any caller
          ' value. Example: an entry with IsOrganic False and ProductTypeID Nothing serves a
          ' request with IsOrganic True and ProductTypeID 5, and ApplyLinq narrows the rows.
          ' DBSearchText must be equal because it was applied by the procedure.
          If cachedItem.DBSearchText = DBSearchText AndAlso
            (Not cachedItem.HasStock OrElse cachedItem.HasStock = HasStock) AndAlso
            (Not cachedItem.IsBiodynamic OrElse cachedItem.IsBiodynamic = IsBiodynamic) AndAlso
            (Not cachedItem.IsFineWine OrElse cachedItem.IsFineWine = IsFineWine) AndAlso
            (Not cachedItem.IsNotZero OrElse cachedItem.IsNotZero = IsNotZero) AndAlso
            (Not cachedItem.IsOrganic OrElse cachedItem.IsOrganic = IsOrganic) AndAlso
            (Not cachedItem.IsSparkling OrElse cachedItem.IsSparkling = IsSparkling) AndAlso
            (Not cachedItem.PickListID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.PickListID, PickListID)) AndAlso
            (Not cachedItem.ProductCategoryID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ProductCategoryID, ProductCategoryID)) AndAlso
            (Not cachedItem.ProductID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID)) AndAlso
            (Not cachedItem.ProductSubCategoryID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ProductSubCategoryID, ProductSubCategoryID)) AndAlso
            (Not cachedItem.ProductTypeID.HasValue OrElse GeneralHelpers.ExactMatch(cachedItem.ProductTypeID, ProductTypeID)) AndAlso
            (Not cachedItem.IsVegan OrElse cachedItem.IsVegan = IsVegan) AndAlso
            (Not cachedItem.IsVegetarian OrElse cachedItem.IsVegetarian = IsVegetarian) Then
            NewItem = cachedItem
            Exit For
          End If
        End If

      Next

      ' MasterData is still Nothing only when no cached entry matched.
      If NewItem.MasterData Is Nothing Then

        ' The ID comes from clock ticks, so later items get larger IDs.
        NewItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, expiry and row cap are per-procedure settings read from DataLayer.
        NewItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickListItem)
        NewItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickListItem)
        NewItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickListItem)

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks

        ' Records the parameters sent, built by the item from its filter values.
        NewItem.Parameters = NewItem.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open becomes an ordinary Exception, caught below and recorded through
          ' Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = NewItem.QueryTimeout,
            .CommandText = NewItem.ProcName
          }
          cmd.Parameters.AddRange(NewItem.SQLParameters.ToArray)

          adapter.SelectCommand = cmd

          'load dt
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()
          'done
          Dim rowCount As Integer = dt.Rows.Count

          ' Example: with MaxRows 500 and 750 rows, the first 500 are kept and IsMaxRows is set.
          ' With MaxRows 0, Clone gives an empty table with the same columns, because
          ' CopyToDataTable throws on an empty sequence.
          If rowCount > NewItem.MaxRows Then
            NewItem.IsMaxRows = True
            dt = If(NewItem.MaxRows.Value > 0, dt.AsEnumerable.Take(NewItem.MaxRows.Value).CopyToDataTable, dt.Clone())
          End If

          NewItem.MasterData = dt

          ' The item is cached only on this success path, so failed queries are retried on the
          ' next call.
          CacheItemList.Add(NewItem)

          ' Finalise takes a general exception fourth and a SqlException fifth; the catches below
          ' fill whichever slot applies.
          NewItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          NewItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          NewItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          conn?.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed query returns the unfiltered item and skips both the max-rows callback and
        ' ApplyLinq.
        If Not NewItem.Success Then
          Return NewItem
        End If

      End If

      ' This fires each time a truncated item is served, including from cache.
      If NewItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(NewItem)
      End If

      ' DBSearchText is not passed because the procedure has already applied it.
      Return NewItem.ApplyLinq(HasStock, IsBiodynamic, IsFineWine, IsNotZero, IsOrganic, IsSparkling, PickListID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, IsVegan, IsVegetarian)
    Finally
      ' Runs on every exit, including the early return and cache hits, where ShowDALHourGlass was
      ' never invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

#Region "SAVER METHODS"

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the PickListItemID written back by the procedure.
    ''' </summary>
    Public Function [Save](ActualItemQty As Decimal?, Notes As String, PickListItemID As Int32?) As ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      ' InputOutput lets the procedure write back the ID that is read after execution.
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PickListItemID", SqlDbType.Int, ParameterDirection.InputOutput, PickListItemID))

      Dim result As ProcResult = New ProcResult With {
        .ProcName = "usp_SavePickListItem",
        .RootName = "PickListItem",
        .Parameters = parameters,
        .ProcType = Enums.ProcType.SAVE
      }

      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection
      Dim cmd As SqlCommand
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePickListItem),
          .CommandText = result.ProcName
        }
        cmd.Parameters.AddRange(parameters.ToArray)

        cmd.ExecuteNonQuery()

        ' The lookup uses the name "@PickListItemID", so the parameter must carry that name. A
        ' DBNull result becomes an exception, so it is recorded as a failure.
        If cmd.Parameters("@PickListItemID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for PickListItemID")
        End If
        result.ReturnValue = CType(cmd.Parameters("@PickListItemID").Value, Int32?)

        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' This runs even when the save fails. It clears the list on RENNONOR.DataLayer.PickListItem,
        ' so later Get calls re-query.
        CacheExpiry.ExpireSaveRelatedCache()
        conn?.CloseConn()
        conn.Dispose()
      End Try

      ' Returned whether the save succeeded or failed; callers must inspect the result.
      Return result
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class
End Namespace
