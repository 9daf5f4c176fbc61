Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.DeliveryOrderLine
  ''' <summary>
  ''' Reads, saves and deletes delivery order lines through stored procedures, holding read results
  ''' in a memory cache. Save and Delete report failures through ProcResult rather than throwing.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DeliveryOrderLine"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#Region "Constructors"
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    ''' <summary>
    ''' A Nothing ID is passed straight into the entry and the cache match.
    ''' </summary>
    Public Function [Get](Optional ByVal DeliveryOrderLineID As Integer? = Nothing) As CacheItem
      Dim cacheEntry As New CacheItem(DeliveryOrderLineID)
      cacheEntry.ProcName = "usp_GetDeliveryOrderLine"
      cacheEntry.RootName = "DeliveryOrderLine"
      cacheEntry.RootDisplayName = "DeliveryOrderLine"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        'Expire cache items
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim cI As CacheItem = Nothing
          If Me.CacheItemList.TryTake(cI) AndAlso cI.ExpiryDateTime > DateTime.Now Then
            Me.CacheItemList.Add(cI)
          End If
        Next

        ' Latest expiry first, so when several items match, the newest copy is used.
        For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.DeliveryOrderLineID, DeliveryOrderLineID) Then
              'try and use the max rows from the db if possible.
              cacheEntry = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.DeliveryOrderLineID, DeliveryOrderLineID) Then
              cacheEntry = item
              Exit For
            End If
          End If
        Next

        ' Goes to the database only when the chosen entry has no data yet.
        If cacheEntry.MasterData Is Nothing Then

          ' Current time in 100 ns ticks serves as the cache item ID.
          cacheEntry.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row limit are looked up per procedure, so each procedure can have
          ' its own settings.
          cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine)
          cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine)
          cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine)

          Dim conn As Connection = New Connection
          Dim cmd As SqlCommand
          Dim adapter As SqlDataAdapter = New SqlDataAdapter
          Dim newMasterData As DataTable = New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          'set up the cacheitem parameters
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            ' Only shown when the database is used; the outer Finally hides it on every path.
            RENNONOR.ShowDALHourGlass?.Invoke

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

              cmd = New SqlCommand()
              With cmd
                .Connection = conn.Conn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = cacheEntry.QueryTimeout
                .CommandText = cacheEntry.ProcName
              End With

              cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

              adapter.SelectCommand = cmd

              ' Load mode suspends notifications, index upkeep and constraints during Fill and
              ' restores them at EndLoadData.
              newMasterData.BeginLoadData()
              adapter.Fill(newMasterData)
              newMasterData.EndLoadData()

              Dim returned As Integer = newMasterData.Rows.Count
              ' Nothing when there is no limit, and If treats Nothing as False, so nothing is cut.
              ' With MaxRows 500 and 620 rows returned, the entry is flagged and the first 500
              ' rows are kept.
              Dim isMaxRowsExceeded As Boolean? = If(cacheEntry.MaxRows Is Nothing, Nothing, returned > cacheEntry.MaxRows)
              If isMaxRowsExceeded Then
                cacheEntry.IsMaxRows = True
                newMasterData = (From row In newMasterData Take cacheEntry.MaxRows).CopyToDataTable
              End If

              cacheEntry.MasterData = newMasterData

              ' Reached only after a successful fill, so a failed read never adds to the cache.
              Me.CacheItemList.Add(cacheEntry)

              cacheEntry.Finalise(webUserName, startTicks)

            Else
              ' Sends the connection message to the general handler, so it ends up in Finalise
              ' like any other error.
              Throw New Exception(conn.ConnectionError)
            End If

          Catch sqlEx As SqlException
            ' Handled before the general Exception because it is more specific. It goes to a
            ' different Finalise argument.
            cacheEntry.Finalise(webUserName, startTicks, , , sqlEx)

          Catch ex As Exception
            cacheEntry.Finalise(webUserName, startTicks, , ex)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            ' Runs whether the read succeeded or failed.
            conn.Dispose()
            adapter.Dispose()
          End Try

          'raise success checks
          If Not cacheEntry.Success Then
            ' A failed entry comes back without raising the max rows event.
            Return cacheEntry
          End If

        End If

        'raise max rows exceeded event here in case the data is from cache.
        If cacheEntry.IsMaxRows Then
          ' Raised for cached and fresh entries alike, so callers are told each time a trimmed set
          ' is handed out.
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If

        Return cacheEntry

      Finally
        ' Also runs on a cache hit, where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke

      End Try
    End Function
#End Region

#Region "Save"
    ''' <summary>
    ''' Creates a new Record or updates the existing matching record in the system.
    ''' </summary>
    ''' <param name="ApproxWeight">Optional: Approximate weight of the goods to be transported</param>
    ''' <param name="CollectionDate">Optional: Date of the collection</param>
    ''' <param name="CollectionLocation">Optional: Preferred pickup location for the goods</param> 
    ''' <param name="DeliveryLocation">Optional: The address where the goods are to be delivered to.</param>
    ''' <param name="DeliveryOrderLineID">Optional: ID of the deliveryorderline to be updated, if empty a new deliveryorderline will be created.</param>
    ''' <param name="DeliveryServiceLevelID">Optional: Transportation service level for the delivery</param>
    ''' <param name="LinePrice">Optional: The price per line, this is a summation of other relevant lineprices.</param>
    ''' <param name="NoOfCases">Optional: The total number of cases to be transported</param>
    ''' <param name="NoOfPallets">Optional: The total number of pallets to be Transported</param>
    ''' <param name="Note">Optional: Any special information or instructions that should be recorded for the courier.</param> 
    ''' <param name="PurchaseOrderID">Optional: The purchase order id that this line relates to.</param>
    ''' <param name="RedsExcVAT">Optional: Calculated total cost</param>
    ''' <param name="RelatedPurchaseOrderID">Optional: The purchaseorderline for which the returns where raised.</param> 
    ''' <param name="ReleaseCode">Optional: The release code required for the collection</param>
    ''' <param name="ScheduledDeliveryDate">Optional: The date the goods are to be delivered</param>
    ''' <returns>Procedure Result object</returns>
    Public Function Save(
                        ByVal ApproxWeight As Decimal?,
                        ByVal CollectionDate As Date?,
                        ByVal CollectionLocation As String,
                        ByVal DeliveryLocation As String,
                        ByVal DeliveryOrderLineID As Integer?,
                        ByVal DeliveryServiceLevelID As Integer?,
                        ByVal LinePrice As Decimal?,
                        ByVal NoOfCases As Integer?,
                        ByVal NoOfPallets As Integer?,
                        ByVal Note As String,
                        ByVal PurchaseOrderID As Integer?,
                        ByVal RedsExcVAT As Decimal?,
                        ByVal RelatedPurchaseOrderID As Integer?,
                        ByVal ReleaseCode As String,
                        ByVal ScheduledDeliveryDate As Date?
                           ) As ProcResult

      ' Errors are recorded on the ProcResult and not thrown to the caller.
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        'Add parameters for each required field.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ApproxWeight", SqlDbType.Decimal, ParameterDirection.Input, ApproxWeight))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CollectionDate", SqlDbType.Date, ParameterDirection.Input, CollectionDate))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CollectionLocation", SqlDbType.VarChar, ParameterDirection.Input, CollectionLocation))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryLocation", SqlDbType.VarChar, ParameterDirection.Input, DeliveryLocation))
        ' InputOutput lets a Nothing ID ask the procedure to create a line. The procedure writes
        ' the new or existing ID back here.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, DeliveryOrderLineID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryServiceLevelID", SqlDbType.Int, ParameterDirection.Input, DeliveryServiceLevelID))
        ' Money type keeps prices in SQL Server's fixed money scale.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LinePrice", SqlDbType.Money, ParameterDirection.Input, LinePrice))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NoOfCases", SqlDbType.Int, ParameterDirection.Input, NoOfCases))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NoOfPallets", SqlDbType.Int, ParameterDirection.Input, NoOfPallets))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Note", SqlDbType.VarChar, ParameterDirection.Input, Note))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RedsExcVAT", SqlDbType.Money, ParameterDirection.Input, RedsExcVAT))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RelatedPurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, RelatedPurchaseOrderID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ReleaseCode", SqlDbType.VarChar, ParameterDirection.Input, ReleaseCode))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduledDeliveryDate", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDate))


        Dim result As New ProcResult
        result.ProcName = "usp_SaveDeliveryOrderLine"
        result.RootName = "DeliveryOrderLine"
        result.Parameters = parameters
        result.ProcType = Enums.ProcType.SAVE

        RENNONOR.ShowDALHourGlass?.Invoke

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        Try
          ' Moves a failed connection into the general handler, so it is reported through
          ' Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand
          With cmd
            .Connection = conn.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDeliveryOrderLine)
            .CommandText = result.ProcName
          End With

          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          ' A missing output ID counts as failure, so ReturnValue is set only when an ID came
          ' back.
          If cmd.Parameters("@DeliveryOrderLineID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for DeliveryOrderLineID")
          Else
            result.ReturnValue = cmd.Parameters("@DeliveryOrderLineID").Value
          End If

          'checks for success / failure
          result.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlException
          result.Finalise(webUserName, startTicks, , , sqlEx)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally
          ' Runs in Finally, so related cache is cleared even when the save fails, and later reads
          ' go back to the database.
          CacheExpiry.ExpireSaveRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke

      End Try
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Delete a DeliveryOrderLine from the system.
    ''' </summary>
    ''' <param name="DeliveryOrderLineID">Required:ID of the deliveryorderline to be Deleted.</param>
    ''' <returns>Procedure Result object</returns>
    Public Function Delete(ByVal DeliveryOrderLineID As Integer?) As ProcResult

      ' Input only; a Nothing ID is passed on to the procedure unchanged.
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        'Add parameters for each required field.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryOrderLineID", SqlDbType.Int, ParameterDirection.Input, DeliveryOrderLineID))


        Dim result As New ProcResult
        result.ProcName = "usp_DeleteDeliveryOrderLine"
        result.RootName = "DeliveryOrderLine"
        result.Parameters = parameters
        result.ProcType = Enums.ProcType.DELETE

        RENNONOR.ShowDALHourGlass?.Invoke

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand
          With cmd
            .Connection = conn.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDeliveryOrderLine)
            .CommandText = result.ProcName
          End With

          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          'checks for success / failure
          result.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlException
          result.Finalise(webUserName, startTicks, , , sqlEx)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally
          ' Runs in Finally, so related cache is cleared whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke

      End Try
    End Function
#End Region


  End Class

End Namespace
