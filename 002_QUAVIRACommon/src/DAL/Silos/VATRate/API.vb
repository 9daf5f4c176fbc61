' Provides read, save and delete access to VAT rates through stored procedures, with an in-memory
' cache in front of reads. Get first purges expired entries from CacheItemList. It then reuses a
' cached result that can cover the requested filters, or otherwise calls usp_GetVATRate and caches
' the table; in both cases ApplyLinq narrows the data to the request. Save and Delete each run
' their procedure on a new connection, record the outcome in a ProcResult and trigger related
' cache expiry in a Finally block, so expiry runs whether or not the procedure succeeded. Every
' public method stamps LastActivityDateTime and invokes the hide-hourglass callback on exit.
Namespace DAL.Silos.VATRate
Public Class API

#Region " Fields "

  ''' <summary>
  ''' Supplies server, database, user name and password to the OpenConn call in Get, Save and
  ''' Delete; it is set only in the constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

#End Region

#Region " Constructor "

  Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Cache shared by calls to Get. Each entry holds one fetched table and the filters it was
  ''' fetched with. Get takes entries out and adds them back while purging, so their order changes
  ''' between calls.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "VATRate"

  ''' <summary> Gets whether an item with the specified ID exists in the cache. </summary>
  ''' <param name="id"> The cache item ID to check for. </param>
  ''' <value> True if an item with the given ID exists in the cache, otherwise False. </value>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Linear scan, so it stays True while any entry, including a duplicate, carries the ID.
      Return (From item In CacheItemList Where item.CacheItemID = id).Any()
    End Get
  End Property

#End Region

#Region " Methods - Public "

  ''' <summary>
  ''' The Boolean filters default to False, and the matching below treats False as no filter on that
  ''' column; VATTypeID uses Nothing for no filter.
  ''' </summary>
  Public Function [Get](Optional IsCurrent As Boolean = Nothing,
                        Optional VATTypeID As Integer? = Nothing,
                        Optional IsStandard As Boolean = Nothing) As CacheItem

#Region " Setup "

    ' Starts as an empty item carrying the request filters; the search below replaces it with a
    ' cached item when one can serve this request.
    Dim cacheItem As New CacheItem(IsCurrent, VATTypeID, IsStandard)

    cacheItem.ProcName = "usp_GetVATRate"
    cacheItem.RootName = "VATRate"
    cacheItem.RootDisplayName = "VATRate"

    Dim webUserName As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

#End Region 'Setup

    Try

#Region " Clear Expired Cache Items "

      ' Count is read once, and each pass takes one entry and adds it back only if it has not
      ' expired. With three entries and one expired, three passes leave two entries.
      For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

#End Region 'Clear Expired Cache Items

#Region " Access DB If Cache Disabled Or No Matching Data Cached Yet "

      ' Newest expiry first, so the most recent usable fetch wins when several match.
      Dim matchingData = (From item In CacheItemList Order By item.ExpiryDateTime Descending)

      For Each item In matchingData
        ' A truncated table may lack rows for other filters, so it is reused only for exactly the
        ' same three filter values.
        If item.IsMaxRows Then
          If Common.Helpers.GeneralHelpers.ExactMatch(item.IsCurrent, IsCurrent) AndAlso
             Common.Helpers.GeneralHelpers.ExactMatch(item.VATTypeID, VATTypeID) AndAlso
             Common.Helpers.GeneralHelpers.ExactMatch(item.IsStandard, IsStandard) Then
            cacheItem = item
            Exit For
          End If
        Else
          ' A complete table fetched unfiltered can serve any request, because ApplyLinq narrows
          ' it later. One fetched with a filter serves only requests with that same filter: an
          ' entry cached with IsCurrent True is skipped for a request with IsCurrent False.
          If item.IsCurrent AndAlso item.IsCurrent <> IsCurrent Then Continue For
          If item.VATTypeID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.VATTypeID, VATTypeID) Then Continue For
          If item.IsStandard AndAlso item.IsStandard <> IsStandard Then Continue For
          cacheItem = item
          Exit For
        End If
      Next

      ' MasterData is still Nothing here when no cached entry replaced the new item, so the
      ' database is queried.
      If cacheItem.MasterData Is Nothing Then

#Region " Set DAL-Related Cache Item Properties "

        ' Ticks serve as the ID. Two fetches in the same tick would share an ID, and CacheExists
        ' still reports True for it.
        cacheItem.CacheItemID = Date.Now.Ticks
        ' Timeout, cache lifetime and row cap all come from the per-procedure settings for
        ' usp_GetVATRate.
        cacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVATRate)
        cacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVATRate)
        cacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVATRate)

#End Region 'Set DAL-Related Cache Item Properties

        Using conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
          Dim dtResult As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          ' Records the parameters built from the filters on the item, for reporting alongside its
          ' result.
          cacheItem.Parameters = cacheItem.SQLParameters

#Region " Fill DataTable By Calling DB "

          Try

            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into an exception so it reaches the same Finalise path as
            ' query errors.
            If conn.OpenConn(_appDbCredentials.Server,
                             _appDbCredentials.Database,
                             _appDbCredentials.UserName,
                             _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlClient.SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = cacheItem.QueryTimeout,
                .CommandText = cacheItem.ProcName
            }
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = cmd
            ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraints on
            ' the DataTable while Fill loads the rows.
            dtResult.BeginLoadData()
            sqlDataAdapter.Fill(dtResult)
            dtResult.EndLoadData()

            'Strip out any rows in excess of MaxRows returned by the DB.
            Dim rowCount As Integer = dtResult.Rows.Count
            ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
            ' IsMaxRows is set. With MaxRows 0 or less and any rows returned, an empty table with
            ' the same columns is kept.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dtResult = If(cacheItem.MaxRows > 0, dtResult.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dtResult.Clone())
            End If

            cacheItem.MasterData = dtResult

            ' Only a fill that raised no exception reaches this Add, so a failed fetch is never
            ' cached.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(webUserName, startTicks)

          Catch sqlEx As SqlClient.SqlException
            ' A SqlException goes into its own Finalise argument, separate from other exceptions.
            cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
          Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, Nothing, ex)
          Finally
            ' Runs on success and failure alike, before the Using block disposes the connection.
            conn.CloseConn()
            sqlDataAdapter.Dispose()
          End Try

#End Region 'Fill DataTable By Calling DB

        End Using

        'We've filled a DataTable from the DB. We would typically only return
        'a Cache Item for a failed proc execution by ApplyLinq() however, by
        'returning a Cache Item right now (for a failed proc execution), we
        'allow the caller to get proc execution report data if they want it.
        If Not cacheItem.Success Then Return cacheItem

#End Region 'Access DB If Cache Disabled Or No Matching Data Cached Yet

      End If

#Region " Handle IsMaxRows "

      ' Runs for both fresh and cached truncated results, so the handler can react to each served
      ' result that hit the row cap.
      If cacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

#End Region 'Handle IsMaxRows

#Region " Apply Linq - May Be You Could Improve Performance ? "

      ' Filters the cached or freshly fetched table down to this request's values.
      Return cacheItem.ApplyLinq(IsCurrent, VATTypeID, IsStandard)

#End Region 'Apply Linq - May Be You Could Improve Performance ?

    Finally
      ' Runs on every exit, including cache hits where the show-hourglass callback was not
      ' invoked.
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' VATRateID is sent as InputOutput, and the value the procedure writes back becomes ReturnValue.
  ''' </summary>
  Public Function Save(DateFrom As Date?,
                       DateTo As Date?,
                       VATRate As Decimal?,
                       VATRateID As Integer?,
                       VATTypeID As Integer?) As Framework.ProcResult
    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

    Try
      With parameters
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("VATRate", SqlDbType.Decimal, ParameterDirection.Input, VATRate))
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.InputOutput, VATRateID))
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, VATTypeID))
      End With

      Dim procResult As New Framework.ProcResult With {
        .ProcName = "usp_SaveVATRate",
        .RootName = "VATRate",
        .Parameters = parameters,
        .ProcType = DAL.Constants.Enums.ProcType.SAVE
      }

      Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

#Region " Update One Or More Records "

      Using conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          If conn.OpenConn(_appDbCredentials.Server,
                           _appDbCredentials.Database,
                           _appDbCredentials.UserName,
                           _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

          cmd = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveVATRate),
            .CommandText = procResult.ProcName
          }
          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          ' The lookup uses the name "@VATRateID", so the name CreateParameter gives the parameter
          ' must match it. A DBNull result becomes an exception and is reported through Finalise
          ' as a failure.
          If cmd.Parameters("@VATRateID").Value Is DBNull.Value Then Throw New Exception("No value was returned for VATRateID")
          procResult.ReturnValue = CType(cmd.Parameters("@VATRateID").Value, Integer?)
          procResult.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlClient.SqlException
          procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
        Catch ex As Exception
          procResult.Finalise(webUserName, startTicks, Nothing, ex)
        Finally
          ' Placed in Finally, so cached reads are expired even when the save failed partway.
          CacheExpiry.ExpireSaveRelatedCache()
          conn.CloseConn()
        End Try
      End Using

#End Region 'Update One Or More Records

      Return procResult

    Finally
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Runs usp_DeleteVATRate for one ID and reports the outcome in a ProcResult; no output value is
  ''' read back.
  ''' </summary>
  Public Function Delete(VATRateID As Integer?) As Framework.ProcResult
    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

    Try
      With parameters
        .Add(DAL.Helpers.ParameterHelper.CreateParameter("VATRateID", SqlDbType.Int, ParameterDirection.Input, VATRateID))
      End With

      Dim procResult As New Framework.ProcResult With {
        .ProcName = "usp_DeleteVATRate",
        .RootName = "VATRate",
        .Parameters = parameters,
        .ProcType = DAL.Constants.Enums.ProcType.DELETE
      }

      Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

#Region " Delete Items From DB "

      Using conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          If conn.OpenConn(_appDbCredentials.Server,
                           _appDbCredentials.Database,
                           _appDbCredentials.UserName,
                           _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

          cmd = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteVATRate),
            .CommandText = procResult.ProcName
          }
          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          procResult.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlClient.SqlException
          procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
        Catch ex As Exception
          procResult.Finalise(webUserName, startTicks, Nothing, ex)
        Finally
          ' Placed in Finally, so related cache entries are expired whether or not the delete
          ' succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()
          conn.CloseConn()
        End Try
      End Using

#End Region 'Delete Items From DB

      ' Errors inside the connection block are caught and passed to Finalise rather than rethrown,
      ' so callers learn of failure from this result.
      Return procResult

    Finally
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region 'Methods - Public

End Class
End Namespace
