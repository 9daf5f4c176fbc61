' Serves purchase order reads through an in-memory cache, and writes through a save stored
' procedure, against the database named by the credentials given at construction. Get first drops
' expired items from CacheItemList and then reuses the newest matching item. Only when none
' matches does it run usp_GetPurchaseOrder, trim the rows to MaxRows and add the new item to the
' list. Save sends every field as a parameter to usp_SavePurchaseOrder and returns the order ID
' the procedure hands back; it then asks CacheExpiry to expire save-related cache whether or not
' the save worked. Both methods stamp RENNONOR.LastActivityDateTime and hide the hourglass in an
' outer Finally.
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.PurchaseOrder

Public Class API

#Region " Internals "

  ''' <summary>
  ''' Set once by the constructor and read on every connection open in Get and Save.
  ''' </summary>
  Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

  ' Cache retained in list
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "PurchaseOrder"

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return (From t In CacheItemList Where t.CacheItemID = id).Any()
    End Get
  End Property

#End Region

  Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Returns a cached or freshly queried item for the given ID. Omitting the ID leaves
  ''' PurchaseOrderID as Nothing, which is then used both as the match key and as the procedure
  ''' parameter.
  ''' </summary>
  Public Function [Get](Optional PurchaseOrderID As Int32? = Nothing) As CacheItem

    Dim ci As New CacheItem(PurchaseOrderID)
    ci.ProcName = "usp_GetPurchaseOrder"
    ci.RootName = "PurchaseOrder"
    ci.RootDisplayName = "PurchaseOrder"

    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      ' Runs as many times as there were items at the start, taking one item each pass and
      ' re-adding it only while its expiry is still ahead. For example, with three items of which
      ' one has expired, two remain afterwards. A failed TryTake just moves on to the next pass.
      For flushIndex As Integer = 1 To CacheItemList.Count
        Dim itemToFlush As CacheItem = Nothing
        If CacheItemList.TryTake(itemToFlush) AndAlso itemToFlush.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToFlush)
      Next

      '-----------------------------------------------------------
      ' Get the latest item which found and not expired
      '-----------------------------------------------------------
      '
      For Each c In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

        ' Items are visited latest expiry first, so the most recently loaded match wins; both
        ' branches take an item only when ExactMatch holds for the stored and requested IDs.
        If c.IsMaxRows Then
          If ExactMatch(c.PurchaseOrderID, PurchaseOrderID) Then
            ci = c
            Exit For
          End If
        Else
          Dim isRelevantCacheItem As Boolean = True
          If Not ExactMatch(c.PurchaseOrderID, PurchaseOrderID) Then isRelevantCacheItem = False

          If isRelevantCacheItem Then
            ci = c
            Exit For
          End If
        End If

      Next

      '-----------------------------------------------------------
      ' If existing item is valid, use it,
      '  Otherwise, create the data item in the cache ...
      '-----------------------------------------------------------
      '
      If ci.MasterData Is Nothing Then

        ' Reaching here means no cached item matched, because a new item has no MasterData. The
        ' tick count becomes the ID that CacheExists looks up.
        ci.CacheItemID = DateTime.Now.Ticks
        ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder)
        ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder)
        ' MaxRows is nullable; when it is Nothing the row-count comparison below is not True and
        ' no trimming happens.
        ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder)

        Dim conn As New DAL.Framework.Connection, cmd As Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter, dt As New Data.DataTable
        Dim startTicks As Int64 = DateTime.Now.Ticks

        ' SQLParameters builds a new list on every read, so the list kept here is separate from
        ' the one handed to the command below.
        ci.Parameters = ci.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open is turned into an exception so that it lands in the generic Catch and is
          ' recorded through Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New Data.SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = ci.QueryTimeout,
            .CommandText = ci.ProcName}
          cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' With MaxRows 500 and 650 rows fetched, only the first 500 rows are kept and IsMaxRows
          ' is set for the handler further down.
          If dt.Rows.Count > ci.MaxRows Then
            ci.IsMaxRows = True
            dt = (From t As Data.DataRow In dt Take ci.MaxRows.Value).CopyToDataTable
          End If

          ci.MasterData = dt
          ' The item joins the cache only after the fill succeeds, so a failed query leaves
          ' nothing for later calls to reuse.
          CacheItemList.Add(ci)

          ci.Finalise(webUserName, startTicks)

        Catch sqlEx As Data.SqlClient.SqlException
          ci.Finalise(webUserName, startTicks, sqlException:=sqlEx)

        Catch ex As Exception
          ci.Finalise(webUserName, startTicks, exception:=ex)

        Finally
          ' Runs after either Catch, so the connection and adapter are released whether the query
          ' succeeded or failed.
          conn?.CloseConn()
          conn.Dispose()
          da.Dispose()

        End Try

        ' Success is read after Finalise; on failure the item is returned at once and the MaxRows
        ' handler is skipped. Cache hits that carry IsMaxRows do raise that handler again.
        If Not ci.Success Then Return ci

      End If


      '---------------------------------------------------------------------------------------
      ' Alert handlers to MaxRows (currently used by default command form to display warning)
      '---------------------------------------------------------------------------------------
      '
      If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

      Return ci

    Finally

      ' Runs on every exit, including cache hits that never showed the hourglass and the early
      ' return on failure.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

  ''' <summary>
  ''' Wraps each argument as a stored procedure parameter and returns a ProcResult. Exceptions
  ''' caught here are passed to Finalise rather than rethrown.
  ''' </summary>
  Public Function Save(AdminNote As String,
      CurrencyID As Int32?,
      DeliveryLocationID As Int32?,
      ExchangeRate As Decimal?,
      InBondDelivery As Boolean,
      PurchaseByUID As Int32?,
      PurchaseOrderID As Int32?,
      ScheduledDeliveryDate As DateTime?,
      StockTypeID As Int32?,
      SupplierID As Int32?,
      SupplierNote As String
      ) As DAL.Framework.ProcResult

    Dim pp As New List(Of Data.SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      pp.Add(CreateParameter("AdminNote", SqlDbType.VarChar, ParameterDirection.Input, AdminNote))
      pp.Add(CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
      pp.Add(CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
      pp.Add(CreateParameter("ExchangeRate", SqlDbType.Decimal, ParameterDirection.Input, ExchangeRate))
      pp.Add(CreateParameter("InBondDelivery", SqlDbType.Bit, ParameterDirection.Input, InBondDelivery))
      pp.Add(CreateParameter("PurchaseByUID", SqlDbType.Int, ParameterDirection.Input, PurchaseByUID))
      ' InputOutput: the passed ID goes in, and the value the procedure leaves is read back under
      ' the name @PurchaseOrderID after execution.
      pp.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))
      pp.Add(CreateParameter("ScheduledDeliveryDate", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDate))
      pp.Add(CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
      pp.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
      pp.Add(CreateParameter("SupplierNote", SqlDbType.VarChar, ParameterDirection.Input, SupplierNote))

      Dim result As New DAL.Framework.ProcResult With {
        .ProcName = "usp_SavePurchaseOrder",
        .RootName = "PurchaseOrder",
        .Parameters = pp,
        .ProcType = Constants.Enums.ProcType.SAVE
        }

      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New DAL.Framework.Connection
      Dim cmd As Data.SqlClient.SqlCommand
      Dim startTicks As Int64 = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New Data.SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePurchaseOrder),
            .CommandText = result.ProcName
          }
        cmd.Parameters.AddRange(pp.ToArray)

        cmd.ExecuteNonQuery()
        ' A DBNull output counts as failure: the thrown exception falls to the generic Catch and
        ' is recorded by Finalise.
        If cmd.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for PurchaseOrderID")
        Else
          result.ReturnValue = DirectCast(cmd.Parameters("@PurchaseOrderID").Value, Int32?)
        End If
        result.Finalise(webUserName, startTicks)

      Catch sqlEx As Data.SqlClient.SqlException
        result.Finalise(webUserName, startTicks, sqlException:=sqlEx)

      Catch ex As Exception
        result.Finalise(webUserName, startTicks, exception:=ex)

      Finally
        ' Sits in Finally, so related cache is expired even when the save failed.
        CacheExpiry.ExpireSaveRelatedCache()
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
