' Reads, saves and deletes stock locations through three stored procedures, and keeps read results
' in an in-memory cache owned by each API instance. Get drops expired entries and looks for a
' cached table that can answer the request. On a miss it runs the read procedure, caps the rows at
' MaxRows and caches the table. Save and Delete run their procedures and record the outcome on a
' ProcResult through Finalise, then expire related cache in a Finally block. Each public call
' stamps RENNONOR.LastActivityDateTime and always ends by invoking the hide-hourglass callback.
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.ComponentModel
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Customers

Namespace DAL.Silos.StockLocation

  Public Class API
    ''' <summary>
    ''' Set once in the constructor and used to open a new connection on every database call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Holds every cached read for this instance, and Get purges expired entries on each call.
    ''' Because entries are taken and re-added, the collection is read and changed without a
    ''' separate lock.
    ''' </summary>
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "StockLocation"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Dim c = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return c > 0
      End Get
    End Property

    ''' <summary>
    ''' Returns a CacheItem that ApplyLinq has filtered by the given IDs. Failures are not thrown to
    ''' the caller; they come back as an item whose Success is false after Finalise has recorded the
    ''' exception.
    ''' </summary>
    Public Function [Get](
      Optional ByVal DispatchLocationID As Integer? = Nothing,
      Optional ByVal LocationID As Integer? = Nothing
    ) As CacheItem


      'create cache item
      Dim ci As CacheItem = New CacheItem(DispatchLocationID, LocationID)
      ' These values are only used when no cached entry matches, because a hit replaces ci with
      ' the cached item.
      ci.ProcName = "usp_GetStockLocation"
      ci.RootName = "StockLocation"
      ci.RootDisplayName = "StockLocation"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'purge expired cache
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' The loop runs as many times as there were items at the start, taking one item each
          ' pass and re-adding it only if it has not expired. With the default queue ordering,
          ' each item is examined once. For example, three entries with one expired leaves two.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'try to get cache with most recent expiry
        For Each cde In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          'special handling for max rows
          If cde.IsMaxRows Then

            'max row exact match
            If GeneralHelpers.ExactMatch(cde.DispatchLocationID, DispatchLocationID) _
             AndAlso GeneralHelpers.ExactMatch(cde.LocationID, LocationID) Then
              ' A capped entry holds only the first MaxRows rows, so a narrower request could need
              ' rows it lacks. It is reused only when both filters match exactly.
              ci = cde
              Exit For
            End If

          Else

            'test non-max row params
            If cde.DispatchLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cde.DispatchLocationID, DispatchLocationID) Then Continue For
            ' An entry cached with a null filter is not checked on that field, so it can serve any
            ' value there, and ApplyLinq narrows the rows later. For example, an entry cached as
            ' (Nothing, 5) can serve a request for (7, 5).
            If cde.LocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cde.LocationID, LocationID) Then Continue For

            ci = cde
            Exit For


          End If
        Next

        'no usable cache, get from server
        If ci.MasterData Is Nothing Then
          ' This is the miss path. Tick-based IDs make entries distinct for CacheExists. Timeout,
          ' expiry and row cap come from per-procedure settings.
          ci.CacheItemID = DateTime.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation)
          Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          ci.Parameters = ci.SQLParameters

          Try
            Try

              RENNONOR.ShowDALHourGlass?.Invoke()

              ' A failed open becomes an exception, which the Catch below turns into an
              ' unsuccessful item rather than letting it propagate.
              If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(conn.ConnectionError)
              End If

              cmd = New SqlClient.SqlCommand()
              cmd.Connection = conn.Conn
              cmd.CommandType = CommandType.StoredProcedure
              cmd.CommandTimeout = ci.QueryTimeout
              cmd.CommandText = ci.ProcName
              cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

              adapter.SelectCommand = cmd
              dt.BeginLoadData()
              adapter.Fill(dt)
              dt.EndLoadData()

              'data set caps for speed. If we need to know if there is more
              'data than the cap we add 1 to our select
              Dim rowCount As Integer = dt.Rows.Count
              ' The procedure is expected to return one row beyond the cap when more data exists.
              ' With MaxRows 500 and 501 rows, the item is flagged and trimmed to 500. If MaxRows
              ' is Nothing, the nullable comparison is not True, so no cap applies.
              If rowCount > ci.MaxRows Then
                ci.IsMaxRows = True
                ' A MaxRows of 0 keeps an empty table with the same columns.
                dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable(), dt.Clone())
              End If

              'get the data into our cache object
              ci.MasterData = dt

              'update cache
              CacheItemList.Add(ci)

              'finalise
              ci.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
              ci.Finalise(webUserName, startTicks, sqlException:=sqlEx)
            Catch ex As Exception
              ci.Finalise(webUserName, startTicks, exception:=ex)
            End Try
          Finally
            ' The Finally block closes the connection and releases the adapter whether the read
            ' succeeded or failed.
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          'do not process if unsuccessful
          If Not ci.Success Then Return ci

        End If 'If ci.MasterData Is Nothing Then

        'hand off to our max rows handler, if there is one
        If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

        'apply linq filtering, return data
        Return ci.ApplyLinq(DispatchLocationID, LocationID)

      Finally
        ' This runs on every path, including cache hits where the show callback was never invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveStockLocation and returns a ProcResult whose ReturnValue is the StockLocationID
    ''' written back by the procedure.
    ''' </summary>
    Public Function Save(
      ByVal LocationID As Integer?,
      ByVal StockLocationID As Integer?,
      ByVal StockLocationName As String
    ) As ProcResult

      'set params
      Dim parameters As New List(Of SqlClient.SqlParameter)

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        ' The ID is passed InputOutput so the procedure can return the ID of the saved row, which
        ' is read after execution.
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, StockLocationID))
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))

        'create result object
        Dim result As New ProcResult
        result.ProcName = "usp_SaveStockLocation"
        result.RootName = "StockLocation"
        result.Parameters = parameters
        result.ProcType = Constants.Enums.ProcType.SAVE

        'execute query
        'create connection object
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        Try
          Try

            'open connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            'create command
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            ' The timeout is looked up per procedure rather than taken from a CacheItem, because
            ' saves are not cached.
            cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockLocation)
            cmd.CommandText = result.ProcName
            cmd.Parameters.AddRange(parameters.ToArray())

            'execute command
            cmd.ExecuteNonQuery()

            'confirm result of save

            If cmd.Parameters("@StockLocationID").Value Is DBNull.Value Then Throw New Exception("No value was returned for StockLocationID")
            ' A DBNull ID raises an exception, which the Catch below records as a failed save.
            result.ReturnValue = cmd.Parameters("@StockLocationID").Value

            result.Finalise(webUserName, startTicks)

          Catch sqlEx As SqlClient.SqlException
            result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, exception:=ex)
          End Try
        Finally
          ' Related cache is expired even when the save fails, so later reads go back to the
          ' database.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        'return our save data object
        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteStockLocation for one ID. The result is marked successful when
    ''' ExecuteNonQuery completes without throwing, because no output value is checked.
    ''' </summary>
    Public Function Delete(
      ByVal StockLocationID As Integer?
    ) As ProcResult

      'set params
      Dim parameters As New List(Of SqlClient.SqlParameter)

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

        'create result object
        Dim result As New ProcResult
        result.ProcName = "usp_DeleteStockLocation"
        result.RootName = "StockLocation"
        result.Parameters = parameters
        result.ProcType = Constants.Enums.ProcType.DELETE

        'execute query
        'create connection object
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        Try
          Try

            'open connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            'create command
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteStockLocation)
            cmd.CommandText = result.ProcName
            cmd.Parameters.AddRange(parameters.ToArray())

            'execute command
            cmd.ExecuteNonQuery()

            result.Finalise(webUserName, startTicks)

          Catch sqlEx As SqlClient.SqlException
            result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, exception:=ex)
          End Try
        Finally
          ' As with Save, this expiry runs whether or not the delete succeeded, before the
          ' connection is closed.
          CacheExpiry.ExpireDeleteRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        'return our delete data object
        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
