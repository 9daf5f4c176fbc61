' Runs the stored procedure usp_ProcessSalesOrder_ReOpen for one sales order and then empties the
' caches of many other silos, so that later reads of related data go back to the database. Execute
' builds the single SalesOrderID parameter, opens a connection with the credentials given to the
' constructor, and collects the server's informational messages into a StringBuilder through an
' InfoMessage handler. It records success, a SqlException or any other exception through
' ProcResult.Finalise. CacheExpiry.ExpireProcessRelatedCache runs in the inner Finally block, so
' the caches are cleared whether the procedure succeeded or failed. A busy indicator is shown
' before the database work and hidden in an outer Finally block.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Generic

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderDeliveryList
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoice
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoiceList
Imports QUAVIRA.Common.DAL.Silos.BondedPickList
Imports QUAVIRA.Common.DAL.Silos.BondedPickList_List
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem_List
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleDutyDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSummary
Imports QUAVIRA.Common.DAL.Silos.BrokingBondedStock
Imports QUAVIRA.Common.DAL.Silos.BrokingStock_CombinedList
Imports QUAVIRA.Common.DAL.Silos.Client
Imports QUAVIRA.Common.DAL.Silos.Client_DirectDebitList
Imports QUAVIRA.Common.DAL.Silos.Client_List
Imports QUAVIRA.Common.DAL.Silos.Client_Search
Imports QUAVIRA.Common.DAL.Silos.Client_SimpleList
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList
Imports QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation
Imports QUAVIRA.Common.DAL.Silos.ClientStatement
Imports QUAVIRA.Common.DAL.Silos.ClientStatement_EmailList
Imports QUAVIRA.Common.DAL.Silos.ClientStatement_List
Imports QUAVIRA.Common.DAL.Silos.ClientStatementReceipt
Imports QUAVIRA.Common.DAL.Silos.ClientStatementSalesOrder
Imports QUAVIRA.Common.DAL.Silos.CommType_ByPurchaseOrder
Imports QUAVIRA.Common.DAL.Silos.Movement
Imports QUAVIRA.Common.DAL.Silos.Movement_DiscontinuationStock
Imports QUAVIRA.Common.DAL.Silos.Movement_WineSearcherReport
Imports QUAVIRA.Common.DAL.Silos.Product_BySalesOrder
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_GRNIAnalysisList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_List
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_RecipientList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_Search
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_StockReturnList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_Unallocated
Imports QUAVIRA.Common.DAL.Silos.SalesOrder
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_DispatchList
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_Editor
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceReport
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_List
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_Report
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_Unallocated
Imports QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine
Imports QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_List
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_PickList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_SalesAnalysis
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_SalesAnalysis_EMailAddress
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_Search
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_ShortQty
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList
Imports QUAVIRA.Common.DAL.Silos.SupplierInvoice_Balance
Imports QUAVIRA.Common.DAL.Silos.VoucherNo
Imports QUAVIRA.Common.DAL.Silos.VoucherNo_List
Imports QUAVIRA.Common.DAL.Silos.VoucherNo_Search
Imports QUAVIRA.Common.DAL.Silos.WooCommerceExport_ProductBySKU
Imports QUAVIRA.Common.DAL.Silos.WooCommerceImport_Log
Imports QUAVIRA.Common.DAL.Silos.WooCommerceImport_LogRetryList

Namespace DAL.Silos.SalesOrder_ReOpen

    ''' <summary>
    ''' Runs one process procedure and has no read path of its own: Execute never adds to or reads
    ''' CacheItemList.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Set once in the constructor and read only when Execute opens the connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute call, and that builder object
        ''' is handed to the caller as ProcResult.Information.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' Nothing in this class adds items to this list, and ExpireProcessRelatedCache does not
        ''' clear it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)

        Friend Property CacheName As String = "SalesOrder_ReOpen"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Scans the whole list on every call, so an empty list gives False and the cost
                ' grows with the number of cached items.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' No check is made here, so credentials that are Nothing only fail inside Execute's inner
        ''' Try, where the error is recorded through Finalise instead of being thrown.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Errors raised while the connection is opened or the procedure runs are caught and
        ''' recorded in the returned ProcResult. Errors raised before that point, such as while
        ''' building the parameter or showing the busy indicator, still reach the caller, after the
        ''' outer Finally has hidden the indicator.
        ''' </summary>
        Public Function Execute(
                Optional SalesOrderID As Integer? = Nothing
            ) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            ' webUserName is never assigned here, so every
            ' Finalise call receives Nothing for it.
            Dim webUserName As String = Nothing

            ' Updated before any work begins, so a failed call still counts as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' The only parameter, passed as an input Int; when SalesOrderID is omitted its
                ' Nothing value goes to CreateParameter unchanged.
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                ' ProcName is reused as the command text below, so the procedure name is written
                ' only here.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_ProcessSalesOrder_ReOpen",
                    .RootName = "SalesOrder_ReOpen",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }

                ' The null-conditional call does nothing when no handler is assigned; it is paired
                ' with HideDALHourGlass in the outer Finally.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                ' Captured before the connection opens, so the duration passed to Finalise
                ' includes the connection time as well as the execution time.
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    _infoMessage = New StringBuilder
                    ' OpenConn reports failure by returning False, so its error text is turned
                    ' into an exception here and then recorded by the general Catch below.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure rather than taken from a fixed
                    ' value.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_ReOpen)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached before execution so that messages the procedure sends, such as
                    ' PRINT output, are appended to _infoMessage while it runs.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' No result set is read, and the returned row count is discarded.
                    cmd.ExecuteNonQuery()
                    ' On success both exception arguments are Nothing; a failure puts the
                    ' exception in the fourth argument for a general error or in the fifth for a
                    ' SqlException.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' This Catch must stay before the general one: SqlException derives from
                    ' Exception, so the other order would record it in the wrong argument.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally, so a failed call still returns the messages collected before
                    ' the error.
                    procResult.Information = _infoMessage
                    ' cmd.Connection is still Nothing when OpenConn failed, because the assignment
                    ' comes after that check, so there is no handler to remove in that case.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Clears the caches on every call, whether it succeeded or failed, and before
                    ' the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' Returned from inside the outer Try, so HideDALHourGlass runs before the caller
                ' receives the result.
                Return procResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Called by the connection's InfoMessage event and appends each message on its own line;
        ''' it relies on Execute having created _infoMessage first.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Holds only the shared clean-up routine that Execute calls once its database work has
    ''' finished.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the CacheItemList of 75 silos on RENNONOR.DataLayer, one call per silo. Each
        ''' list is cleared as a whole, whichever sales order was reopened, and the list for
        ''' SalesOrder_ReOpen itself is not included.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client and client receipt or statement caches are cleared as well as the sales order
            ' ones.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            ' Covers the SalesOrder silos, including SalesOrder_List, whose column names are
            ' defined in the Fields module.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' The WooCommerce export and import caches are the last entries in the list.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
