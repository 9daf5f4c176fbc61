' Runs one stored procedure that takes no parameters. It collects any server info messages the
' procedure sends and returns the outcome as a ProcResult. Execute opens the connection, runs the
' command and records either success or the caught exception. Its Finally block then attaches the
' collected messages, detaches the message handler, clears a long list of data-layer caches
' through CacheExpiry and closes the connection. The hourglass callbacks wrap the whole run, so
' HideDALHourGlass runs after ShowDALHourGlass whether the call succeeds or fails.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Config_MaskData
    ''' <summary>
    ''' Each instance is bound to one set of database credentials given at construction, and Execute
    ''' can be called on it repeatedly.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Read only inside Execute, where server, database, user name and password go to OpenConn.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Replaced with a fresh builder at the start of each Execute and filled by
        ''' Proc_InfoMessage while the command runs. The same object is then handed to the
        ''' ProcResult.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

#Region " Properties "

        ''' <summary>
        ''' Searched by CacheExists through CacheItemID; nothing in this class adds to or clears it.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Config_MaskData"

        ''' <summary>
        ''' Because this is the Default property, code can write api(5) as shorthand for
        ''' api.CacheExists(5).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True. Every lookup scans the whole collection.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region " Initial Setup "

        ''' <summary>
        ''' Only stores the credentials; no connection is opened until Execute runs.
        ''' </summary>
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Execute "

        ''' <summary>
        ''' Errors from opening the connection or running the procedure are caught and recorded in
        ''' the returned ProcResult rather than thrown. The caches in CacheExpiry are cleared on
        ''' both success and failure.
        ''' </summary>
        Public Function [Execute]() As DAL.Framework.ProcResult

            ' The same empty list goes to procResult.Parameters and to the command, so both see
            ' identical parameters.
            Dim parameters = New List(Of System.Data.SqlClient.SqlParameter)
            ' Never assigned here, so every Finalise call receives Nothing for the user name.
            Dim webUserName As String = Nothing

            ' Stamped before any database work, so the activity time changes even if the call
            ' later fails.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now


            ' The outer Try exists only so the hourglass is hidden however the inner block ends,
            ' including the early Return.
            Try

                Dim procResult = New DAL.Framework.ProcResult() With {
                    .ProcName = "usp_ProcessConfig_MaskData",
                    .RootName = "Config_MaskData",
                    .Parameters = parameters,
                    .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                    }

                ' The null-conditional call makes this a no-op when no show callback has been
                ' assigned.
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()


                Dim conn As New DAL.Framework.Connection
                Dim cmd As New SqlClient.SqlCommand

                ' Captured before the connection is opened, so the elapsed time passed to Finalise
                ' includes connection time. One tick is 100 ns, so a two-second run spans
                ' 20,000,000 ticks.
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' Created before the handler is attached so that no message can arrive while
                    ' the field is still empty.
                    _infoMessage = New System.Text.StringBuilder
                    ' A failed open throws a plain Exception carrying ConnectionError. The general
                    ' Catch records it, and cmd.Connection stays Nothing.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure from the data layer rather than using
                    ' the SqlCommand default.
                    cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_MaskData)
                    cmd.CommandText = procResult.ProcName
                    ' With the empty list this adds nothing, but parameters added to the list
                    ' above would reach the command here.
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached after the connection is assigned to the command. Messages the
                    ' server sends during ExecuteNonQuery land in _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Any rows or counts returned are ignored; only success or failure matters.
                    cmd.ExecuteNonQuery()
                    ' The fourth Finalise argument holds a general exception and the fifth a
                    ' SqlException, judging by the two Catch branches below. Nothing in either
                    ' slot marks success.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException  ' Handle the SQL exception
                    ' This Catch must stay above the general one because the first matching Catch
                    ' wins. Swapping them would file SQL errors in the general-exception slot.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception                         ' Handle all other exceptions
                    ' Also receives the exception thrown when OpenConn fails.
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Set in Finally so messages gathered before a failure are still returned to
                    ' the caller.
                    procResult.Information = _infoMessage
                    ' The guard matters when OpenConn failed, because the connection was never
                    ' assigned to the command. Detaching stops the connection from holding a
                    ' reference back to this instance.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Runs on every path, so a failed or timed-out procedure still empties all the
                    ' listed caches.
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' CloseConn runs before Dispose, and both happen after the cache clearing.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' The outer Finally below runs before this value reaches the caller.
                Return procResult

            Finally
                ' Paired with the show callback above and skipped quietly when none is set.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message becomes its own line, appended in the order SQL Server raises them
        ''' on this connection.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Has no state of its own and exists only to hold the shared clearing routine that Execute
    ''' calls from its Finally block.
    ''' </summary>
    Public Class CacheExpiry

        ' Expire the process related caches
        Public Shared Sub ExpireProcessRelatedCache()

            ' Each line empties one data-layer entity's CacheItemList in turn, with no lock around
            ' the sequence. Another thread reading caches meanwhile may see some cleared and
            ' others not yet cleared.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' The menu-count refresh flag is raised partway through the list, right after the
            ' ContactLog action-count cache is emptied. Every clear after it still runs.
            QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            ' Clearing continues down the list in the same one-call-per-entity pattern; adding a
            ' new cached entity means adding its own line here.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportClientReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportCustomer.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportJournal.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSalesInvoice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSupplier.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSupplierInvoice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_RecordCount.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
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
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
            ' The method only empties collections and raises the one flag; it refills none of
            ' them.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
