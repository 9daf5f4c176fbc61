Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_CurrentStock
''' <summary>
''' Serves stock movement queries from an in-memory cache of earlier results, and calls the database
''' only when no cached entry can answer the query.
''' </summary>
Public Class API

#Region " Private Parameters / Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Each entry holds one query's criteria and its rows. Expired entries are cleared at the start
  ''' of every Get call.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "Movement_CurrentStock"

#End Region 'Private Parameters / Properties

#Region " Constructors "

  Public Sub New(appDbCredentials As AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub

#End Region 'Constructors

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
  ''' the tick count taken when the entry was fetched.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  ''' <summary>
  ''' Boolean filters default to False, so False means the flag is not being filtered on.
  ''' </summary>
  Public Function [Get](Optional ByVal [DBSearchText] As String = Nothing,
                        Optional ByVal [IsActive] As Boolean = Nothing,
                        Optional ByVal [IsBiodynamic] As Boolean = Nothing,
                        Optional ByVal [IsFineWine] As Boolean = Nothing,
                        Optional ByVal [IsOrganic] As Boolean = Nothing,
                        Optional ByVal [IsSparkling] As Boolean = Nothing,
                        Optional ByVal [IsStockItem] As Boolean = Nothing,
                        Optional ByVal [LocationID] As Integer? = Nothing,
                        Optional ByVal [ProductCategoryID] As Integer? = Nothing,
                        Optional ByVal [ProductID] As Integer? = Nothing,
                        Optional ByVal [ProductSubCategoryID] As Integer? = Nothing,
                        Optional ByVal [ProductTagID] As Integer? = Nothing,
                        Optional ByVal [ProductTypeID] As Integer? = Nothing,
                        Optional ByVal [StockLocationID] As Integer? = Nothing,
                        Optional ByVal [StockTypeID] As Integer? = Nothing,
                        Optional ByVal [IsVegan] As Boolean = Nothing,
                        Optional ByVal [IsVegetarian] As Boolean = Nothing) As CacheItem

    ' Starts with no MasterData. If it is still empty after the cache search, the database is
    ' called.
    Dim details As New CacheItem(
      [DBSearchText],
      [IsActive],
      [IsBiodynamic],
      [IsFineWine],
      [IsOrganic],
      [IsSparkling],
      [IsStockItem],
      [LocationID],
      [ProductCategoryID],
      [ProductID],
      [ProductSubCategoryID],
      [ProductTagID],
      [ProductTypeID],
      [StockLocationID],
      [StockTypeID],
      [IsVegan],
      [IsVegetarian]
    ) With {.ProcName = "usp_GetMovement_CurrentStock",
            .RootName = "Movement_CurrentStock",
            .RootDisplayName = "Movement_CurrentStock"}

    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      'First remove any expired
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'See if this query (including parameters) has already been run and cached
      For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

        ' A truncated entry holds only the first MaxRows rows, so it cannot be narrowed further in
        ' memory. Every criterion must match exactly.
        If item.IsMaxRows Then

          'If any criteria includes wildcards then don't try to match, just use original data call
          If ExactMatch(item.DBSearchText, [DBSearchText]) AndAlso
             ExactMatch(item.IsActive, [IsActive]) AndAlso
             ExactMatch(item.IsBiodynamic, [IsBiodynamic]) AndAlso
             ExactMatch(item.IsFineWine, [IsFineWine]) AndAlso
             ExactMatch(item.IsOrganic, [IsOrganic]) AndAlso
             ExactMatch(item.IsSparkling, [IsSparkling]) AndAlso
             ExactMatch(item.IsStockItem, [IsStockItem]) AndAlso
             ExactMatch(item.LocationID, [LocationID]) AndAlso
             ExactMatch(item.ProductCategoryID, [ProductCategoryID]) AndAlso
             ExactMatch(item.ProductID, [ProductID]) AndAlso
             ExactMatch(item.ProductSubCategoryID, [ProductSubCategoryID]) AndAlso
             ExactMatch(item.ProductTagID, [ProductTagID]) AndAlso
             ExactMatch(item.ProductTypeID, [ProductTypeID]) AndAlso
             ExactMatch(item.StockLocationID, [StockLocationID]) AndAlso
             ExactMatch(item.StockTypeID, [StockTypeID]) AndAlso
             ExactMatch(item.IsVegan, [IsVegan]) AndAlso
             ExactMatch(item.IsVegetarian, [IsVegetarian]) Then

            ' The loop runs newest expiry first, so the most recently fetched match wins.
            details = item
            Exit For

          End If

        Else

          ' A wider cached result can serve a narrower query, because ApplyLinq filters it
          ' afterwards. Unset flags and null IDs on the entry match anything. DBSearchText and
          ' ProductTagID are not passed to ApplyLinq, so they must match exactly.
          If item.DBSearchText = [DBSearchText] AndAlso
             If(Not item.IsActive, True, item.IsActive = [IsActive]) AndAlso
             If(Not item.IsBiodynamic, True, item.IsBiodynamic = [IsBiodynamic]) AndAlso
             If(Not item.IsFineWine, True, item.IsFineWine = [IsFineWine]) AndAlso
             If(Not item.IsOrganic, True, item.IsOrganic = [IsOrganic]) AndAlso
             If(Not item.IsSparkling, True, item.IsSparkling = [IsSparkling]) AndAlso
             If(Not item.IsStockItem, True, item.IsStockItem = [IsStockItem]) AndAlso
             If(item.LocationID Is Nothing, True, ExactMatch(item.LocationID, [LocationID])) AndAlso
             If(item.ProductCategoryID Is Nothing, True, ExactMatch(item.ProductCategoryID, [ProductCategoryID])) AndAlso
             If(item.ProductID Is Nothing, True, ExactMatch(item.ProductID, [ProductID])) AndAlso
             If(item.ProductSubCategoryID Is Nothing, True, ExactMatch(item.ProductSubCategoryID, [ProductSubCategoryID])) AndAlso
             ExactMatch(item.ProductTagID, [ProductTagID]) AndAlso
             If(item.ProductTypeID Is Nothing, True, ExactMatch(item.ProductTypeID, [ProductTypeID])) AndAlso
             If(item.StockLocationID Is Nothing, True, ExactMatch(item.StockLocationID, [StockLocationID])) AndAlso
             If(item.StockTypeID Is Nothing, True, ExactMatch(item.StockTypeID, [StockTypeID])) AndAlso
             If(Not item.IsVegan, True, item.IsVegan = [IsVegan]) AndAlso
             If(Not item.IsVegetarian, True, item.IsVegetarian = [IsVegetarian]) Then

            details = item
            Exit For

          End If

        End If

      Next

      'If we could not find the list in memory then get from the db
      If details.MasterData Is Nothing Then

        'Build the details object to store the data for this item
        With details

          ' This tick value becomes the key that CacheExists looks up.
          .CacheItemID = DateTime.Now.Ticks
          .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)
          .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)
          .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          ' Start tick count. Finalise receives it to time the call.
          Dim startTicks As Long = DateTime.Now.Ticks

          'Run the stored proc to get the master data for this item for this user
          .Parameters = .SQLParameters 'Copy parameters for SQLParameters to Parameters so that it shows on GUI

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Raising an exception sends a connection failure through the general catch, so the
            ' result carries the error.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            ' The timeout is read per fetch, so a changed setting applies to the next database
            ' call.
            cmd = New SqlCommand With {.Connection = conn.Conn,
                                       .CommandType = CommandType.StoredProcedure,
                                       .CommandTimeout = details.QueryTimeout,
                                       .CommandText = details.ProcName}

            cmd.Parameters.AddRange(.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            ' Suspends notifications and constraint checks while rows load.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            'Work out if number of rows is max rows
            Dim rowcount As Integer = dt.Rows.Count

            ' For example, MaxRows 500 and 750 rows returned: the first 500 are kept and IsMaxRows
            ' is set. Exactly 500 rows are not flagged.
            If rowcount > .MaxRows Then
              .IsMaxRows = True
              'We have more rows than we want to return, so return only rows up to the max
              dt = If(.MaxRows > 0, dt.AsEnumerable.Take(.MaxRows).CopyToDataTable(), dt.Clone())
            End If

            ' Set before caching, so every cached entry has data and is never refetched by the
            ' MasterData check.
            .MasterData = dt

            'Cache data
            CacheItemList.Add(details)

            'Time how long it took
            .Finalise(webUserName, startTicks)

          Catch ex As SqlException
            ' SQL errors go in a different Finalise argument from other exceptions.
            .Finalise(webUserName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            .Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            ' Runs on failure too, so the connection is always released.
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try 'Finally

          'Return early if the call failed
          If Not .Success Then Return details

        End With

      End If 'DataTable Is Nothing

      'Call the max rows handler if there are too many records for us to cache data locally
      If details.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(details)

      'Apply the user's selections/filters
      Return details.ApplyLinq([IsActive],
                               [IsBiodynamic],
                               [IsFineWine],
                               [IsOrganic],
                               [IsSparkling],
                               [IsStockItem],
                               [LocationID],
                               [ProductCategoryID],
                               [ProductID],
                               [ProductSubCategoryID],
                               [ProductTypeID],
                               [StockLocationID],
                               [StockTypeID],
                               [IsVegan],
                               [IsVegetarian])

    Finally
      '-FORCE THE HOURGLASS TO CLOSE
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try 'Finally

  End Function

End Class 'API
End Namespace
