Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ErrorLog
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ErrorLog"

    Public Sub New(appDbCredentials As AppDBCredentials)
      MyBase.New
      _appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    ''' <summary>
    ''' The result is always passed through ApplyLinq with the requested parameters. DateFrom,
    ''' DateTo and DBSearchText are not passed to it, so a cached item is only reused when those
    ''' three match.
    ''' </summary>
    Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional DBSearchText As String = Nothing,
                          Optional ErrorLogID As Integer? = Nothing, Optional ErrorNo As Integer? = Nothing, Optional ErrorTypeID As Integer? = Nothing,
                          Optional IsError As Boolean = False, Optional MajorVersion As Integer? = Nothing, Optional MinorVersion As Integer? = Nothing,
                          Optional UserName As String = Nothing, Optional WebUserName As String = Nothing) As CacheItem
      Dim tmpCacheItem As New CacheItem(DateFrom, DateTo, DBSearchText, ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion,
                  MinorVersion, UserName, WebUserName)
      tmpCacheItem.ProcName = "usp_System_GetErrorLog"
      tmpCacheItem.RootName = "ErrorLog"
      tmpCacheItem.RootDisplayName = "ErrorLog"
      Dim ProcError As String = Nothing

      Try
        'Remove all expired cacheitems
        For i = 1 To CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
        Next

        'Get most recent cache of this process (sort desc by expirydatetime) & return first hit
        'Loop through the cacheitems for the process attempting to match identical search parameters
        For Each priorItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated result is missing rows, so only an identical request may reuse it. A
          ' complete result is reused when the dates and search text match and every other
          ' parameter either matches or was Nothing before. For example, a prior ErrorNo of
          ' Nothing covers a request for ErrorNo 5, but a prior ErrorNo of 5 does not cover a
          ' request for Nothing. A prior IsError of False covers either request.
          If priorItem.IsMaxRows Then
            'If a max rows cacheitem then exact parameter match is required
            If GeneralHelpers.ExactMatch(priorItem.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(priorItem.DateTo, DateTo) AndAlso
                GeneralHelpers.ExactMatch(priorItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(priorItem.ErrorLogID, ErrorLogID) AndAlso
                GeneralHelpers.ExactMatch(priorItem.ErrorNo, ErrorNo) AndAlso GeneralHelpers.ExactMatch(priorItem.ErrorTypeID, ErrorTypeID) AndAlso
                GeneralHelpers.ExactMatch(priorItem.IsError, IsError) AndAlso GeneralHelpers.ExactMatch(priorItem.MajorVersion, MajorVersion) AndAlso
                GeneralHelpers.ExactMatch(priorItem.MinorVersion, MinorVersion) AndAlso GeneralHelpers.ExactMatch(priorItem.UserName, UserName) AndAlso
                GeneralHelpers.ExactMatch(priorItem.WebUserName, WebUserName) Then
              tmpCacheItem = priorItem
              Exit For
            End If
          Else
            'If NOT a max rows cacheitem then an exact parameter match is not required
            'i.e. If the cache item does not have paramater X then this is assumed to 
            'mean X is NOT a filter criteria for the process.  That being the case this
            'cacheitem result can be trimmed down and used in place of a new proc run
            'e.g. if accounts only exist for 'John','Jim','Amy' it is assumed that the 
            '     result for name 'Amy' is a subset 'can contain' of the search set
            '     i.e. a full list would be 'Amy','Adam'

            'If the params previously used match the params currently requested
            'OR if the params previously used DOES NOT CONTAIN the params currently requested then process the cacheitem subset
            'Note: if params previously processed results in the condition (previousparam=1) then the following
            '      conditions should be met (currentparam=1) OR (currentparams is IRRELEVANT)
            '      NB: If a proc result hasn't returned a max rows result then any parameters it hasn't 'seen'
            '      i.e not returned a result on, is considered to be = everything for that parameter. 
            '      For example all projects with a contract number result has a max rows
            '      So a proc result on contract number x exists (i.e. < maxrows) so this must be ALL
            '      possible results for that paramater contract number x and therefore it must be an exact
            '      match if requested again to qualify for using the cached results.
            If GeneralHelpers.ExactMatch(priorItem.DateFrom, DateFrom) AndAlso
              GeneralHelpers.ExactMatch(priorItem.DateTo, DateTo) AndAlso
              priorItem.DBSearchText = DBSearchText AndAlso
              (priorItem.ErrorLogID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.ErrorLogID, ErrorLogID) OrElse (priorItem.ErrorLogID Is Nothing)) AndAlso
              (priorItem.ErrorNo IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.ErrorNo, ErrorNo) OrElse (priorItem.ErrorNo Is Nothing)) AndAlso
              (priorItem.ErrorTypeID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.ErrorTypeID, ErrorTypeID) OrElse (priorItem.ErrorTypeID Is Nothing)) AndAlso
              (priorItem.IsError AndAlso priorItem.IsError = IsError OrElse Not priorItem.IsError) AndAlso
              (priorItem.MajorVersion IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.MajorVersion, MajorVersion) OrElse (priorItem.MajorVersion Is Nothing)) AndAlso
              (priorItem.MinorVersion IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.MinorVersion, MinorVersion) OrElse (priorItem.MinorVersion Is Nothing)) AndAlso
              (priorItem.UserName IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.UserName, UserName) OrElse (priorItem.UserName Is Nothing)) AndAlso
              (priorItem.WebUserName IsNot Nothing AndAlso GeneralHelpers.ExactMatch(priorItem.WebUserName, WebUserName) OrElse (priorItem.WebUserName Is Nothing)) Then
              tmpCacheItem = priorItem
              Exit For
            End If
          End If
        Next

        ' Items only enter the list after MasterData is set, so Nothing here means no cache hit
        ' was found.
        If tmpCacheItem.MasterData Is Nothing Then
          'No prior cache found
          tmpCacheItem.CacheItemID = DateTime.Now.Ticks
          tmpCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorLog)
          tmpCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorLog)
          tmpCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorLog)

          'Run process
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim tmpMasterDataTable = New DataTable
          Dim ExecutionTicks = DateTime.Now.Ticks
          tmpCacheItem.Parameters = tmpCacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If
            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = tmpCacheItem.QueryTimeout, .CommandText = tmpCacheItem.ProcName}
            cmd.Parameters.AddRange(tmpCacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill.
            ' EndLoadData restores them.
            tmpMasterDataTable.BeginLoadData()
            adapter.Fill(tmpMasterDataTable)
            tmpMasterDataTable.EndLoadData()
            'Check MaxRows if set & cull excess results
            Dim RowCount = tmpMasterDataTable.Rows.Count
            ' MaxRows is nullable. When it is Nothing the comparison yields Nothing, which If
            ' treats as False, so no cap applies. With MaxRows 500 and 501 rows fetched, the item
            ' is flagged and keeps the first 500 rows.
            If RowCount > tmpCacheItem.MaxRows Then
              tmpCacheItem.IsMaxRows = True
              tmpMasterDataTable = If(tmpCacheItem.MaxRows.Value > 0, tmpMasterDataTable.AsEnumerable.Take(tmpCacheItem.MaxRows.Value).CopyToDataTable, tmpMasterDataTable.Clone())
            End If
            tmpCacheItem.MasterData = tmpMasterDataTable
            ' Only a completed fetch is cached, so failed runs never enter the list.
            CacheItemList.Add(tmpCacheItem)
            tmpCacheItem.Finalise(ProcError, ExecutionTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            tmpCacheItem.Finalise(ProcError, ExecutionTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            tmpCacheItem.Finalise(ProcError, ExecutionTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed run is returned as it is, without filtering and without the max-rows handler.
          If Not tmpCacheItem.Success Then 'Return an unsuccessful cache (native SQL error)
            Return tmpCacheItem
          End If
        End If

        ' A reused truncated item triggers the handler again on every hit.
        If tmpCacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(tmpCacheItem)
        End If

        Return tmpCacheItem.ApplyLinq(ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion, MinorVersion, UserName, WebUserName)
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Public Function Save(ErrorLogID As Integer?, ErrorNo As Integer?, ErrorText As String, ErrorTypeID As Integer?, EventName As String,
                         ExecutionTime As Integer?, ParameterText As String, WebUserName As String) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim ProcError As String = Nothing

      Try
        ' ErrorLogID is both sent and read back. The value the procedure leaves in it becomes
        ' ReturnValue.
        parameters.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.InputOutput, ErrorLogID))
        parameters.Add(ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, ErrorNo))
        parameters.Add(ParameterHelper.CreateParameter("ErrorText", SqlDbType.VarChar, ParameterDirection.Input, ErrorText))
        parameters.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID))
        parameters.Add(ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, EventName))
        parameters.Add(ParameterHelper.CreateParameter("ExecutionTime", SqlDbType.Int, ParameterDirection.Input, ExecutionTime))
        parameters.Add(ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))
        parameters.Add(ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, WebUserName))

        Dim result As New ProcResult With {.ProcName = "usp_System_SaveErrorLog", .RootName = "ErrorLog",
          .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim ExecutionTicks = DateTime.Now.Ticks
        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If
          Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveErrorLog), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()
          'Check for success then set ReturnValue
          If cmd.Parameters("@ErrorLogID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for ErrorLogID")
          End If
          result.ReturnValue = DirectCast(cmd.Parameters("@ErrorLogID").Value, Integer?)
          result.Finalise(ProcError, ExecutionTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlException
          result.Finalise(ProcError, ExecutionTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(ProcError, ExecutionTicks, Nothing, ex, Nothing, False)
        Finally
          ' Caches are cleared even when the save failed, since this runs in Finally.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try
        Return result
      Finally
        ' The hourglass is hidden on every path, including when building the parameters throws.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry
    ''' <summary>
    ''' Clears the error-log and event-log cache lists held by the data layer, so the next Get on
    ''' any of them goes to the database.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
