' Reads, saves and deletes ClientStatement rows through stored procedures, and keeps read results
' in an in-memory cache. Get first drops expired entries from CacheItemList. It then reuses the
' newest entry whose ClientStatementID matches, and only runs usp_GetClientStatement when none
' matches; a fresh result is trimmed to MaxRows and added to the list. Save and Delete run their
' procedures and then, whether they succeed or fail, call CacheExpiry to empty this silo's cache
' and related ones, so later reads query again. Each call stamps LastActivityDateTime and invokes
' the hourglass callbacks, and errors from the database step go to Finalise on the returned object
' rather than being rethrown.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientStatement
''' <summary>
''' CacheExpiry clears the list held by RENNONOR.DataLayer.ClientStatement, so Save and Delete empty
''' this instance's cache only when it is that object.
''' </summary>
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Thread-safe collection shared by all calls on this instance; with the default constructor it
  ''' is backed by a queue, so TryTake returns the oldest added item first.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientStatement"

  Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  ''' <summary>
  ''' The returned item is either a cached one or a new one, and callers check Success and
  ''' MasterData on it rather than catching exceptions from the database step.
  ''' </summary>
  Public Function [Get](
    Optional ClientStatementID As Integer? = Nothing) As DAL.Silos.ClientStatement.CacheItem

    ' Starts as a blank item for this ID; a cached match found below replaces it.
    Dim cacheItem As New DAL.Silos.ClientStatement.CacheItem(ClientStatementID)
    cacheItem.ProcName = "usp_GetClientStatement"
    cacheItem.RootName = "ClientStatement"
    cacheItem.RootDisplayName = "ClientStatement"

    Dim webUserName As String = Nothing

    ' Every call stamps the shared last-activity time, whether or not the cache is hit.
    RENNONOR.LastActivityDateTime = Now

    Try

      ' TryTake removes the head, so each entry is taken once and only unexpired ones are re-added.
      For i = 1 To CacheItemList.Count
        Dim item As DAL.Silos.ClientStatement.CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
      Next

      ' Newest expiry first, so when several entries match the same ID the one refreshed most
      ' recently is returned; both branches stop at the first entry ExactMatch accepts.
      For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.ClientStatementID, ClientStatementID) Then
            cacheItem = item
            Exit For
          End If
        Else
          If Not GeneralHelpers.ExactMatch(item.ClientStatementID, ClientStatementID) Then Continue For
          cacheItem = item
          Exit For
        End If

      Next

      ' Entries are added to the list only after MasterData is set, so a missing MasterData means
      ' no cached match was found and the database must be queried.
      If cacheItem.MasterData Is Nothing Then

        ' Ticks are 100-nanosecond units and give the ID that CacheExists looks up; two items
        ' created within the same tick would share one ID.
        cacheItem.CacheItemID = DateTime.Now.Ticks
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientStatement)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientStatement)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientStatement)

        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New Data.DataTable
        Dim startTicks = DateTime.Now.Ticks
        ' SQLParameters builds a new list on each read, so the list kept in Parameters and the one
        ' added to the command below are separate lists.
        cacheItem.Parameters = cacheItem.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open becomes an exception, so the generic Catch hands conn.ConnectionError to
          ' Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
          cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
          adapter.SelectCommand = cmd
          ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraint
          ' checks while Fill adds the rows.
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          ' Example: MaxRows 500 and 620 rows returned keeps the first 500 and flags the item.
          ' With MaxRows 0, an empty table with the same columns is kept.
          If dt.Rows.Count > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
          End If

          cacheItem.MasterData = dt
          ' Only a successful fill reaches this point, so failed queries are never cached.
          CacheItemList.Add(cacheItem)
          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed query returns at once and skips the max-rows handler; HideDALHourGlass still
        ' runs from the outer Finally.
        If Not cacheItem.Success Then Return cacheItem

      End If

      ' This also runs for cached hits, so a trimmed result triggers the handler every time it is
      ' returned.
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
      Return cacheItem

    Finally
      ' Runs on every exit path, including cache hits where ShowDALHourGlass was never invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' Runs usp_SaveClientStatement and puts the ID the procedure writes back into ReturnValue;
  ''' failures are recorded through Finalise on the result.
  ''' </summary>
  Public Function Save(
    ClientStatementID As Integer?,
    LocationID As Integer?,
    Notes As String) As Framework.ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Now

    Try

      ' InputOutput lets the procedure write the saved row's ID back into this parameter, which is
      ' read after execution.
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.InputOutput, ClientStatementID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      Dim result As New Framework.ProcResult With {.ProcName = "usp_SaveClientStatement", .RootName = "ClientStatement", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Framework.Connection
      Dim cmd As SqlClient.SqlCommand
      Dim startTicks = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientStatement), .CommandText = result.ProcName}
        cmd.Parameters.AddRange(parameters.ToArray)
        cmd.ExecuteNonQuery()
        ' A null output counts as failure, and the thrown exception lands in the generic Catch
        ' where Finalise records it.
        If cmd.Parameters("@ClientStatementID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientStatementID")
        result.ReturnValue = DirectCast(cmd.Parameters("@ClientStatementID").Value, Integer?)
        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlClient.SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' This sits in Finally, so even a failed save empties this cache and the related ones and
        ' forces the next reads to query again.
        Call CacheExpiry.ExpireSaveRelatedCache
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' Runs usp_DeleteClientStatement for one ID; no output parameter is read back.
  ''' </summary>
  Public Function Delete(ClientStatementID As Integer?) As Framework.ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Now

    Try

      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))
      Dim result As New Framework.ProcResult With {.ProcName = "usp_DeleteClientStatement", .RootName = "ClientStatement", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Framework.Connection
      Dim cmd As SqlClient.SqlCommand
      Dim startTicks = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientStatement), .CommandText = result.ProcName}
        cmd.Parameters.AddRange(parameters.ToArray)
        cmd.ExecuteNonQuery()
        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlClient.SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' As in Save, the related caches are cleared whether or not the delete succeeded.
        Call CacheExpiry.ExpireDeleteRelatedCache
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

End Namespace
