Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.Location
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal IsHeadOffice As Boolean = False, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal IsWWAgency As Boolean = False) As CacheItem
      Dim cacheItem As New CacheItem(IsActive, IsHeadOffice, LocationID, IsWWAgency) With {.ProcName = "usp_GetLocation", .RootName = "Location", .RootDisplayName = "Location"}
      Dim webUserName As String = Nothing

      ' This is recorded even when the result comes from the cache.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' ### remove expired cache items
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' ### try getting a result from the cache
        For Each maxRowsItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Check for MaxRows case first
          If maxRowsItem.IsMaxRows Then
            ' A truncated result holds only the first MaxRows rows, so it is reused only when all
            ' four filters match exactly; any looser reuse could miss rows that were cut off.
            If GeneralHelpers.ExactMatch(maxRowsItem.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(maxRowsItem.IsHeadOffice, IsHeadOffice) AndAlso
               GeneralHelpers.ExactMatch(maxRowsItem.LocationID, LocationID) AndAlso GeneralHelpers.ExactMatch(maxRowsItem.IsWWAgency, IsWWAgency) Then
              cacheItem = maxRowsItem
              Exit For
            End If
            Continue For
          End If

          ' A complete cached result can serve a narrower request: a flag that is false or a
          ' LocationID with no value on the cached item means those rows were not filtered, so
          ' only filters actually set on the cached item must agree. ApplyLinq then narrows the
          ' rows to this request.
          If maxRowsItem.IsActive AndAlso maxRowsItem.IsActive <> IsActive Then Continue For
          If maxRowsItem.IsHeadOffice AndAlso maxRowsItem.IsHeadOffice <> IsHeadOffice Then Continue For
          Dim CompareLocationID As Integer? = maxRowsItem.LocationID
          If CompareLocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(maxRowsItem.LocationID, LocationID) Then Continue For
          If maxRowsItem.IsWWAgency AndAlso maxRowsItem.IsWWAgency <> IsWWAgency Then Continue For
          ' Taking a cached item replaces the new one, so MasterData is set and the database step
          ' below is skipped.
          cacheItem = maxRowsItem
          Exit For
        Next

        ' ### no valid result in cache so get from the DB
        If cacheItem.MasterData Is Nothing Then

          ' setup cache params
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation)

          ' setup sql params
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dstSQL As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          ' copy the latest values to the sql param objects
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            ' inform any linked UIs that data access is starting
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' open the connection and create the data adapter and table
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            ' Fill the datatable
            dstSQL.BeginLoadData()
            adapter.Fill(dstSQL)
            dstSQL.EndLoadData()

            ' Track if the max rows value for the procedure has been exceeded
            Dim rows As Integer = dstSQL.Rows.Count
            ' MaxRows is nullable; with no value the comparison yields Nothing, which If treats as
            ' false, so nothing is truncated. For example, MaxRows 500 and 620 rows keep the first
            ' 500 and set IsMaxRows.
            If rows > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              ' A MaxRows of 0 with any rows keeps an empty table with the same columns.
              dstSQL = If(cacheItem.MaxRows.Value > 0, dstSQL.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable(), dstSQL.Clone())
            End If

            ' associate the results with the cache item
            cacheItem.MasterData = dstSQL
            ' add the cache item to the cache collection
            CacheItemList.Add(cacheItem)

            ' update the cache item and the query audit
            cacheItem.Finalise(webUserName, startTicks)

          Catch ex As SqlException
            cacheItem.Finalise(webUserName, startTicks, sQLException:=ex)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, exception:=ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed lookup returns before ApplyLinq and the max rows handler. It was never added
          ' to the cache because the Add comes after the fill.
          If Not cacheItem.Success Then Return cacheItem

        End If

        ' This handler fires for truncated results from the cache as well as from the database.
        If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

        Return cacheItem.ApplyLinq(IsActive, IsHeadOffice, LocationID, IsWWAgency)
      Finally
        ' Hide runs on every exit, including cache hits and failures before Show was ever invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Public Function Save(ByVal AddressText As String, ByVal ContactText As String, ByVal DefaultStockLocationID As Integer?, ByVal DepartmentCode As String, ByVal IsActive As Boolean, ByVal LocationID As Integer?, ByVal LocationName As String, ByVal LocationTypeID As Integer?, ByVal RemoteServerID As Integer?, ByVal SortOrder As Integer?, ByVal SupplierID As Integer?) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' create the sql parameters
        parameters.Add(ParameterHelper.CreateParameter("AddressText", SqlDbType.VarChar, ParameterDirection.Input, AddressText))
        parameters.Add(ParameterHelper.CreateParameter("ContactText", SqlDbType.VarChar, ParameterDirection.Input, ContactText))
        parameters.Add(ParameterHelper.CreateParameter("DefaultStockLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultStockLocationID))
        parameters.Add(ParameterHelper.CreateParameter("DepartmentCode", SqlDbType.VarChar, ParameterDirection.Input, DepartmentCode))
        parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        ' InputOutput lets a caller pass no value for a new location and receive the id the
        ' procedure assigns.
        parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.InputOutput, LocationID))
        parameters.Add(ParameterHelper.CreateParameter("LocationName", SqlDbType.VarChar, ParameterDirection.Input, LocationName))
        parameters.Add(ParameterHelper.CreateParameter("LocationTypeID", SqlDbType.Int, ParameterDirection.Input, LocationTypeID))
        parameters.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, RemoteServerID))
        parameters.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
        parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
        Dim result As New ProcResult With {.ProcName = "usp_SaveLocation", .RootName = "Location", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

        ' inform any linked UIs that data access is starting
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        Try

          ' open the connection and create the procedure command object
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveLocation), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(parameters.ToArray)

          ' execute the procedure
          cmd.ExecuteNonQuery()

          ' get the value for any output parameters that have been explicitly identified
          If cmd.Parameters("@LocationID").Value Is DBNull.Value Then
            ' A missing id is treated as a failed save. The general catch records it, and the
            ' caller sees it only through the returned result.
            Throw New Exception("No value was returned for LocationID")
          Else
            result.ReturnValue = CType(cmd.Parameters("@LocationID").Value, Integer?)
          End If

          ' update the process result and write to the query audit
          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, sQLException:=ex)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, exception:=ex)
        Finally

          ' Expire RelatedTo Cache
          CacheExpiry.ExpireSaveRelatedCache()

          ' dispose of any resources
          conn?.CloseConn()
          conn.Dispose()
        End Try

        ' SQL and other errors are recorded on the result rather than rethrown, so callers must
        ' check it for success.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Public Function Delete(ByVal LocationID As Integer?) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' create the sql parameters
        parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        ' Errors from the procedure are recorded on this result rather than rethrown, so callers
        ' must check it.
        Dim result As New ProcResult With {.ProcName = "usp_DeleteLocation", .RootName = "Location", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}

        ' inform any linked UIs that data access is starting
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        Try

          ' open the connection and create the procedure command object
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteLocation), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(parameters.ToArray)

          ' execute the procedure
          cmd.ExecuteNonQuery()

          ' update the process result and write to the query audit
          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, sQLException:=ex)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, exception:=ex)
        Finally

          ' Expire RelatedTo Cache
          CacheExpiry.ExpireDeleteRelatedCache()

          ' dispose of any resources
          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
