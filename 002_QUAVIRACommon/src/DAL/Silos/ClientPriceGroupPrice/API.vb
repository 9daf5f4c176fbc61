Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

'============================================================
'Generated code - no changes should go in this file
'============================================================

Namespace DAL.Silos.ClientPriceGroupPrice

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientPriceGroupPrice"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Any()
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ClientPriceGroupID As Integer? = Nothing,
                        Optional ProductID As Integer? = Nothing,
                        Optional ProductTypeID As Integer? = Nothing,
                        Optional DBSearchText As String = Nothing,
                        Optional MaxProductStrength As Decimal? = Nothing,
                        Optional MinProductStrength As Decimal? = Nothing
                       ) As CacheItem
    ' The new item has no MasterData until it is filled. If no cached item matches, this item is
    ' sent to the database.
    Dim item As New CacheItem(ClientPriceGroupID, ProductID, ProductTypeID, DBSearchText, MaxProductStrength, MinProductStrength) With {.ProcName = "usp_GetClientPriceGroupPrice", .RootName = "ClientPriceGroupPrice", .RootDisplayName = "ClientPriceGroupPrice"}
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now
    Try
    'First expire the cache items that have expired
    For i As Integer = 1 To CacheItemList.Count
      Dim takenItem As CacheItem = Nothing
      If Not CacheItemList.TryTake(takenItem) Then Exit For
      If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
    Next

    'Then look through the cache for a matching item (make sure you get the highest expiry datetime first - the first match will be the freshest item)
    For Each cachedItem As CacheItem In (From CacheItems In CacheItemList Order By CacheItems.ExpiryDateTime Descending)
      ' A truncated item holds only the first MaxRows rows, so it may serve only an identical
      ' request. Filtering it further could miss rows that were cut off.
      If cachedItem.IsMaxRows = True Then
        If ExactMatch(cachedItem.ClientPriceGroupID, ClientPriceGroupID) AndAlso ExactMatch(cachedItem.ProductID, ProductID) AndAlso ExactMatch(cachedItem.ProductTypeID, ProductTypeID) AndAlso ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso ExactMatch(cachedItem.MaxProductStrength, MaxProductStrength) AndAlso ExactMatch(cachedItem.MinProductStrength, MinProductStrength) Then
          item = cachedItem
          Exit For
        End If
      Else
        ' A non-truncated item holds every row for its filters. If one of its three IDs is empty,
        ' it is broader than the request, and ApplyLinq later narrows it down.
        If cachedItem.ClientPriceGroupID.HasValue AndAlso Not ExactMatch(cachedItem.ClientPriceGroupID, ClientPriceGroupID) Then Continue For 'This takes care of the data filtering (no match in the related cache = go to the database)
        If cachedItem.ProductID.HasValue AndAlso Not ExactMatch(cachedItem.ProductID, ProductID) Then Continue For 'This takes care of the data filtering (no match in the related cache = go to the database)
        If cachedItem.ProductTypeID.HasValue AndAlso Not ExactMatch(cachedItem.ProductTypeID, ProductTypeID) Then Continue For 'This takes care of the data filtering (no match in the related cache = go to the database)
        ' VB string comparison treats Nothing and "" as equal, so a request with no search text
        ' can reuse an item cached with empty text.
        If cachedItem.DBSearchText <> DBSearchText Then Continue For
        ' Search text and strength limits are not filtered again by ApplyLinq, so they must match
        ' exactly.
        If Not ExactMatch(cachedItem.MaxProductStrength, MaxProductStrength) Then Continue For
        If Not ExactMatch(cachedItem.MinProductStrength, MinProductStrength) Then Continue For
        item = cachedItem
        Exit For
      End If
    Next

    'If there was no cache validated by the end of the search then go to the database
    If item.MasterData Is Nothing Then 'Nothing validated
      'This logic means that you can only cache one business object concurrently
      item.CacheItemID = Date.Now.Ticks
      item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceGroupPrice)
      item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceGroupPrice)
      item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceGroupPrice) 'set by the client at the time

      Using conn As New Framework.Connection
        Using adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim cmd As SqlCommand
          ' Ticks are captured before connecting, so the recorded timing includes connection time.
          Dim startTicks As Long = Date.Now.Ticks

          'Map the parameters
          item.Parameters = item.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke
            'establish a connection
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              ' The connection error is thrown so that the Catch below records it on the item
              ' through Finalise.
              Throw New Exception(conn.ConnectionError)
            End If
            'create a sql command object
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = item.QueryTimeout,
              .CommandText = item.ProcName
            }

            'Add parameters
            cmd.Parameters.AddRange(item.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            'Load the results directly into the data table
            dt.BeginLoadData()
            adapter.Fill(dt) 'execute the sql and fill data table
            dt.EndLoadData()

            'Handle returning MaxRows + 1 so that you can check if there were more rows returned than would normally have been returned
            Dim rowsReturned As Integer = dt.Rows.Count
            ' If MaxRows has no value, the comparison yields Nothing and no truncation happens.
            ' Example: with MaxRows 500 and 501 rows returned, only 500 rows are kept and the item
            ' is flagged.
            If rowsReturned > item.MaxRows Then
              item.IsMaxRows = True
              dt = (From row In dt
                    Take item.MaxRows.Value).CopyToDataTable
            End If

            ' The item is cached only after a successful fill. Failed queries never enter the
            ' cache, so the next call tries the database again.
            item.MasterData = dt

            'Add the item to the cache list
            CacheItemList.Add(item)

            'Finalise the item
            item.Finalise(webUserName, startTicks)

          Catch ex As SqlException
            item.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
          Catch ex As Exception
            item.Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            conn?.CloseConn()
          End Try
          ' On failure the item is returned unfiltered, and the max-rows handler is skipped.
          If item.Success = False Then
            Return item
          End If
        End Using
      End Using
    End If

    'If the max rows was met then record that in the activity logs
    If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

    ' This applies to cache hits and fresh results alike, filtering MasterData by the three
    ' requested IDs.
    Return item.ApplyLinq(ClientPriceGroupID, ProductID, ProductTypeID)
    Finally
      ' This runs on every path, including cache hits and early returns.
      RENNONOR.HideDALHourGlass?.Invoke
    End Try
  End Function

  Public Function Save(ClientPriceGroupID As Integer?, ClientPriceGroupPriceID As Integer?, ItemPrice As Decimal?, ProductID As Integer?) As ProcResult

    Dim webUserName As String = Nothing
    Dim parameters As New List(Of SqlParameter)

    RENNONOR.LastActivityDateTime = Date.Now

    Try
      'Create parameters
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
      ' Input Or Output equals InputOutput. The passed ID goes in, and the procedure writes back
      ' the saved record's ID, which is read below.
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupPriceID", SqlDbType.Int, ParameterDirection.Input Or ParameterDirection.Output, ClientPriceGroupPriceID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

      Dim result As New ProcResult With {
  .ProcName = "usp_SaveClientPriceGroupPrice",
  .RootName = "ClientPriceGroupPrice",
  .Parameters = parameters,
  .ProcType = Constants.Enums.ProcType.SAVE
  }

      RENNONOR.ShowDALHourGlass?.Invoke

      Using conn As New Framework.Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          'establish a connection
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If
          'create a sql command object
          cmd = New SqlCommand With {
    .Connection = conn.Conn,
    .CommandType = CommandType.StoredProcedure,
    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientPriceGroupPrice),
    .CommandText = result.ProcName
}

          'Add parameters
          cmd.Parameters.AddRange(parameters.ToArray)

          cmd.ExecuteNonQuery() 'execute the sql and fill data table

          'Get the output values
          If cmd.Parameters("@ClientPriceGroupPriceID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientPriceGroupPriceID")
          ' The ID is returned as a nullable Integer. Nothing reaches this line, because a DBNull
          ' value throws above.
          result.ReturnValue = CType(cmd.Parameters("@ClientPriceGroupPriceID").Value, Nullable(Of Integer))

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, Nothing, ex)
        Finally
          ' This is in Finally, so related caches are expired even when the save fails or the
          ' connection cannot open.
          CacheExpiry.ExpireSaveRelatedCache()
          conn?.CloseConn()
        End Try

      End Using
      ' Errors are recorded on the result rather than raised, so callers must check its outcome.
      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke
    End Try

  End Function

  Public Function Delete(ClientPriceGroupPriceID As Integer?) As ProcResult

    Dim webUserName As String = Nothing
    Dim parameters As New List(Of SqlParameter)

    RENNONOR.LastActivityDateTime = Date.Now

    Try
      'Create parameters
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupPriceID))

      Dim result As New ProcResult With {
  .ProcName = "usp_DeleteClientPriceGroupPrice",
  .RootName = "ClientPriceGroupPrice",
  .Parameters = parameters,
  .ProcType = Constants.Enums.ProcType.DELETE
  }

      RENNONOR.ShowDALHourGlass?.Invoke

      Using conn As New Framework.Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          'establish a connection
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If
          'create a sql command object
          cmd = New SqlCommand With {
    .Connection = conn.Conn,
    .CommandType = CommandType.StoredProcedure,
    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientPriceGroupPrice),
    .CommandText = result.ProcName
}

          'Add parameters
          cmd.Parameters.AddRange(parameters.ToArray)

          cmd.ExecuteNonQuery() 'execute the sql and fill data table

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, Nothing, ex)
        Finally
          ' This is in Finally, so related caches are expired even when the delete fails.
          CacheExpiry.ExpireDeleteRelatedCache()
          conn?.CloseConn()
        End Try

      End Using
      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke
    End Try

  End Function

End Class

End Namespace
