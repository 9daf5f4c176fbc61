' Runs the stored procedure usp_ProcessConfig_IsWebsiteActionNotification with one bit parameter,
' then empties a long set of data-layer cache lists. API.Execute builds the parameter and opens a
' connection from the credentials given to the constructor. It runs the proc, gathers server info
' messages through Proc_InfoMessage into _infoMessage, and passes timing and any exception to a
' ProcResult. Its Finally block calls CacheExpiry.ExpireProcessRelatedCache whether the proc
' succeeded or failed. The show and hide hourglass callbacks bracket the whole call, and
' _infoMessage is instance state that is replaced at the start of each run and read at its end.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Config_IsWebsiteActionNotification

  Public Class API

    ''' <summary>
    ''' Fixed at construction. Each Execute call opens a fresh connection with this object's server,
    ''' database, user name and password.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Holds the info messages for the current Execute call. It is replaced with a new builder just
    ''' before the proc runs and handed to the result as its Information.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' Items are matched by CacheItemID.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    ''' <summary>
    ''' Matches the RootName that Execute puts on its ProcResult.
    ''' </summary>
    Friend Property CacheName As String = "Config_IsWebsiteActionNotification"

    ''' <summary>
    ''' As the Default property, api(5) is shorthand for api.CacheExists(5). The lookup scans the
    ''' whole collection, and an empty collection gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    ''' <summary>
    ''' Creates a new object of type API.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      ' Stored without a check. If Nothing is passed, reading .Server inside Execute throws, the
      ' general Catch handles it, and the error is recorded on the result rather than raised to
      ' the caller.
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Populates the Config_IsWebsiteActionNotification silo and returns a ProcResult object describing the process call.
    ''' </summary>
    ''' <returns>ProcResult</returns>
    ''' <remarks></remarks>
    Public Function Execute(Optional IsWebsiteActionNotification As Boolean = False) As Framework.ProcResult
      '-------------------------------------------------------------------------
      ' Builds the parameters that will be used to execute the proc
      '-------------------------------------------------------------------------

      ' Create array of parameters
      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Never assigned, so every Finalise call receives Nothing for the user name.
      Dim webUserName As String = Nothing

      ' Set last activity date time for inactivity monitoring
      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      ' This outer Try exists so HideDALHourGlass runs on every exit. That includes an exception
      ' from parameter creation or from the show callback, which is not caught here and reaches
      ' the caller after the hide runs.
      Try

        ' Specify the parameters
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsWebsiteActionNotification", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsWebsiteActionNotification))

        ' Execute proc
        Dim result As New Framework.ProcResult With {.ProcName = "usp_ProcessConfig_IsWebsiteActionNotification", .RootName = "Config_IsWebsiteActionNotification", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
        ' The null-conditional Invoke does nothing when no callback is registered. It is paired
        ' with the hide call in the outer Finally.
        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        ' Initialise members
        Dim conn As New Framework.Connection
        ' Created outside the inner Try so the Finally block can inspect cmd.Connection. When
        ' opening fails, Connection is still Nothing and the handler removal is skipped.
        Dim cmd As New SqlClient.SqlCommand

        ' Ticks are 100-nanosecond units taken before the connection opens, so the duration given
        ' to Finalise includes connection time.
        Dim startTicks As Long = DateTime.Now.Ticks
        ' A new builder per call means messages from an earlier Execute on the same instance never
        ' carry into this result.
        _infoMessage = New Text.StringBuilder()

        ' Inner Try turns every failure into a finalised result instead of an exception for the
        ' caller.
        Try

          ' Open the connection
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' A failed open becomes a general exception carrying the connection's own error text.
            ' It lands in the Catch ex As Exception branch, so it appears in Finalise's fourth
            ' argument.
            Throw New Exception(conn.ConnectionError)
          End If

          ' Execute the proc
          With cmd
            .Connection = conn.Conn
            .CommandType = Data.CommandType.StoredProcedure
            ' The timeout is looked up per proc through the enum value, not fixed here.
            .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_IsWebsiteActionNotification)
            .CommandText = result.ProcName
            ' The single bit parameter built above is the only input the proc receives. For
            ' example, Execute(True) sends 1 and Execute() sends 0.
            .Parameters.AddRange(parameters.ToArray)
            ' Attached after the connection is assigned and before execution, so messages raised
            ' while the proc runs reach _infoMessage.
            AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
            ' No rows are read back. The outcome reaches the caller only through Finalise and the
            ' collected messages.
            .ExecuteNonQuery()
            ' Success path: both exception arguments are Nothing.
            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          End With

        Catch ex As SqlClient.SqlException ' caught here to prevent the Proc_InfoMessage event swallowing the exception
          ' The SqlException goes in the fifth argument and the general slot stays Nothing, so the
          ' result tells a database error apart from any other failure.
          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ' A connection failure thrown above arrives here as a general exception in the fourth
          ' argument.
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' Set in Finally, so messages gathered before a failure are still returned alongside the
          ' error.
          result.Information = _infoMessage
          ' Detaches this instance from the connection's event. It is guarded because the
          ' connection is unset if opening failed before the With block.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Expire related cache
          CacheExpiry.ExpireProcessRelatedCache()
          ' Close then Dispose run on every path, including when the open never succeeded. Cache
          ' expiry above also runs regardless of outcome.
          If (Not conn Is Nothing) Then conn.CloseConn()
          conn.Dispose()
        End Try

        ' Return results from the proc call
        Return result

      Finally
        ' Runs after the inner block has produced the result, just before Return hands it back.
        QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Handles SqlConnection.InfoMessage by adding each message as its own line. It relies on
    ''' _infoMessage having been created before the proc executes.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

  ''' <summary>
  ''' Has no state; its one shared method empties many data-layer silo caches through
  ''' RENNONOR.DataLayer.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
      ' Each line empties one silo's list independently. The calls run in order, so an exception
      ' partway would leave the later silos as they were.
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' The only statement here that sets state rather than clearing a list. It flags the menu
      ' count for refresh right after the ContactLog action-count cache is emptied.
      QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
      ' The DBUser silos are cleared here and again further down with the other user-related
      ' lists.
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VATRate.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
      ' Configuration-related silos, including Config itself, are cleared along with the stock and
      ' order data above.
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
      ' The list ends with the WebsiteAction silo. The API class's own CacheItemList is not among
      ' those cleared, so CacheExists on an API instance is unaffected by Execute.
      QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
