' Serves stocktake item totals from a cache shared by all calls on one API instance, and falls
' back to the usp_GetStocktakeItem_Totals stored procedure on a miss. Get first drops expired
' items, then looks for a cached item whose filters cover the request. If none does, it loads and
' caches a new one. Finally it narrows the chosen item's rows with ApplyLinq.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StocktakeItem_Totals

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItem_Totals"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property


    ''' <summary>
    ''' Optional Boolean parameters that default to Nothing are False, which means no filter on that
    ''' flag.
    ''' </summary>
    Function [Get](Optional DBSearchText As String = Nothing, Optional IsNotAsPlanned As Boolean = Nothing, Optional IsNotEmptyLocation As Boolean = Nothing, Optional ProductID As Integer? = Nothing, Optional StockTakeID As Integer? = Nothing) As CacheItem

      Dim ci As New CacheItem(DBSearchText, IsNotAsPlanned, IsNotEmptyLocation, ProductID, StockTakeID)
      ci.ProcName = "usp_GetStocktakeItem_Totals"
      ci.RootName = "StocktakeItem_Totals"
      ci.RootDisplayName = "StocktakeItem_Totals"

      Dim webUserName As String = Nothing : RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' Delete expired cache items from global cache list.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        '       Get list (of the DAL object and as a DataTable) from cache if already loaded (and not expired)
        For Each cci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A truncated item may lack rows the request needs, so it is reused only when all five
          ' filters match exactly.
          If cci.IsMaxRows Then

            If GeneralHelpers.ExactMatch(cci.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(cci.IsNotAsPlanned, IsNotAsPlanned) AndAlso GeneralHelpers.ExactMatch(cci.IsNotEmptyLocation, IsNotEmptyLocation) AndAlso GeneralHelpers.ExactMatch(cci.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(cci.StockTakeID, StockTakeID) Then
              ci = cci ' set reference item to found cache item if all parameters match (asumme the largest dataset from cache will support all the other parameter checks)
              Exit For
            End If

          Else

            ' A complete item is reused when it is at least as broad as the request. Search text
            ' and stocktake must match, but a cached False flag or a cached Nothing ProductID
            ' covers any requested value. Example: a cached item with IsNotAsPlanned False and
            ' ProductID Nothing serves a request for True and 7, and ApplyLinq then narrows its
            ' rows.
            If cci.DBSearchText <> DBSearchText Then Continue For
            If cci.IsNotAsPlanned AndAlso cci.IsNotAsPlanned <> IsNotAsPlanned Then Continue For
            If cci.IsNotEmptyLocation AndAlso cci.IsNotEmptyLocation <> IsNotEmptyLocation Then Continue For
            If cci.ProductID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cci.ProductID, ProductID) Then Continue For
            If Not GeneralHelpers.ExactMatch(cci.StockTakeID, StockTakeID) Then Continue For

            ci = cci ' set reference item to found cache item if all parameters match
            Exit For

          End If

        Next

        ' MasterData is still Nothing only when no cached item was picked, because items are added
        ' to the cache only after their table is set.
        If ci.MasterData Is Nothing Then

          ci.CacheItemID = DateTime.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem_Totals)

          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = DateTime.Now.Ticks
          ci.Parameters = ci.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              cmd = New SqlClient.SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = ci.QueryTimeout,
                .CommandText = ci.ProcName
              }
              cmd.Parameters.AddRange(ci.SQLParameters.ToArray) ' Add the parameter list to the query

              adapter.SelectCommand = cmd
              dt.BeginLoadData()
              adapter.Fill(dt)
              dt.EndLoadData()

              Dim r As Integer = dt.Rows.Count

              ' Example: with MaxRows at 1000 and 1500 rows returned, only the first 1000 are kept
              ' and IsMaxRows is set, which later limits reuse to exact matches.
              If r > ci.MaxRows Then
                ci.IsMaxRows = True
                dt = (From row In dt Take ci.MaxRows).CopyToDataTable
              End If

              ci.MasterData = dt
              ' Only a load that gets this far is cached, so a query that throws is never added.
              CacheItemList.Add(ci) ' Add to cache

              ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False) '1)
            Else
              Throw New Exception(conn.ConnectionError)
            End If

          Catch ex As SqlException
            ' SQL errors and other errors, including a failed connection open, go to different
            ' Finalise arguments.
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False) '2)

          Catch ex As Exception
            ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False) '3)

          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()

          End Try

          ' When Success is False, ci is returned as it is, without the max-rows handler or
          ' ApplyLinq.
          If Not ci.Success Then Return ci ' return empty item.

        End If

        If ci.IsMaxRows Then
          ' This runs for a cache hit on a truncated item as well as for a fresh load.
          RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If

        Return ci.ApplyLinq(IsNotAsPlanned, IsNotEmptyLocation, ProductID)

      Finally
        ' Runs on every exit, including the early return, even though ShowDALHourGlass is invoked
        ' only when loading from the database.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try


    End Function

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
