' Serves product rows for a sales order and line from an in-memory cache, and queries a stored
' procedure on a miss. Get first drops expired entries by taking each item out of the shared
' collection and re-adding only unexpired ones. It then scans what remains, latest expiry first,
' for an item whose two IDs match exactly. On a miss it loads per-procedure settings, fills a
' DataTable, trims it to MaxRows, caches the item and records the outcome through Finalise. The
' hide-hourglass callback always runs in the outer Finally, whether the result came from the cache
' or the database.
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.Product_BySalesOrder
  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; BlockingCollection gives thread-safe take and
    ''' add, which the purge loop relies on.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_BySalesOrder"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return ((From item In CacheItemList Where item.CacheItemID = id).Any())
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional ByVal SalesOrderID As Nullable(Of Integer) = Nothing, Optional ByVal SalesOrderLineID As Nullable(Of Integer) = Nothing) As CacheItem
      ' This fresh item has no MasterData, which is what marks a cache miss further down; a
      ' matching cached item replaces it.
      Dim result = New CacheItem(SalesOrderID, SalesOrderLineID) With {.ProcName = "usp_GetProduct_BySalesOrder", .RootName = "Product_BySalesOrder", .RootDisplayName = "Product_BySalesOrder"}
      Dim webUserName As String = Nothing
      Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        'Purge expired items
        For purgeIndex As Integer = 1 To CacheItemList.Count
          Dim cached As CacheItem = Nothing
          ' The loop runs once per item counted at its start, and each item is taken out and put
          ' back only if it has not expired. For example, with 3 items of which 1 has expired, 2
          ' remain. Exit For stops early if the collection empties first.
          If Not CacheItemList.TryTake(cached) Then Exit For
          If cached.ExpiryDateTime > Date.Now Then CacheItemList.Add(cached)
        Next

        'Find the best match from the cache (if any)
        For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
          ' Both branches need exact matches on both IDs, so the first hit in descending expiry
          ' order is used and later matches are ignored.
          If item.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso
               Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
              result = item
              Exit For
            End If
          Else
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then Continue For
            result = item
            Exit For
          End If
        Next

        'No result in cache, so go to the db
        If result.MasterData Is Nothing Then
          With result
            ' The current time in ticks becomes the ID that CacheExists looks up.
            .CacheItemID = Date.Now.Ticks
            ' Timeout, expiry and row limit are read per stored procedure, so each procedure can
            ' be tuned separately.
            .QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_BySalesOrder)
            .CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_BySalesOrder)
            .MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_BySalesOrder)
          End With

          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          result.Parameters = result.SQLParameters
          Try
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            'Open database connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
              Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = result.QueryTimeout,
              .CommandText = result.ProcName}

            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            'Captain! Load the bloody data.
            dataTable.BeginLoadData()
            adapter.Fill(dataTable)
            dataTable.EndLoadData()
            ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
            ' IsMaxRows is set. With MaxRows 0, any non-empty result keeps an empty table
            ' with the same columns.
            If dataTable.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dataTable = If(result.MaxRows > 0, dataTable.AsEnumerable().Take(result.MaxRows).CopyToDataTable, dataTable.Clone())
            End If
            result.MasterData = dataTable
            ' Only loads that reach this point are cached. An exception from opening the
            ' connection or filling the table skips the Add, and the failed result is returned
            ' below.
            CacheItemList.Add(result)

            result.Finalise(webUserName, startTicks)
          Catch sqlEx As SqlClient.SqlException
            result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, exception:=ex)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          'Any exceptions so return.
          If Not result.Success Then Return result

        End If

        ' Runs for both cached and freshly loaded results that were cut at MaxRows.
        If result.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        Return result
      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Carries the sales order and line filters. API.Get matches cached items on these two values and
  ''' sends them to the procedure through SQLParameters.
  ''' </summary>
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property SalesOrderID As Nullable(Of Integer)
    Public Property SalesOrderLineID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' Null IDs are handed to the parameter helper unchanged.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      'Parameterless constructor required for generic initialisation in API
    End Sub

    Public Sub New(ByVal SalesOrderID As Nullable(Of Integer),
                   ByVal SalesOrderLineID As Nullable(Of Integer))
      Me.SalesOrderID = SalesOrderID
      Me.SalesOrderLineID = SalesOrderLineID
    End Sub
  End Class

  ''' <summary>
  ''' Column names of the rows the procedure returns.
  ''' </summary>
  Public Module Fields
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
  End Module
End Namespace
