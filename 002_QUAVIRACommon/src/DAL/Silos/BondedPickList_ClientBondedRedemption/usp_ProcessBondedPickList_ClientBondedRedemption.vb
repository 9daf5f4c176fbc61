Imports QUAVIRA.Common.DAL.Framework

Imports QUAVIRA.Common.DAL.Constants.Enums

Imports QUAVIRA.Common.Helpers

Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Silos.BondedPickList_ClientBondedRedemption

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace DAL.Silos.BondedPickList_ClientBondedRedemption
    ''' <summary>
    ''' Process records in the client bonded redemption table, based on a bonded product pick list, and insert bonded stock sale details,
    ''' and update the current stock quantities for individual bond and product combinations.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Credentials may be Nothing when the instance is built by code generation. Execute reads
        ''' them inside the inner Try, so a missing value is reported through the returned
        ''' ProcResult rather than thrown.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)

        Friend Property CacheName As String = "BondedPickList_ClientBondedRedemption"

        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>Initialises a new instance of the Silos.BondedPickList_ClientBondedRedemption.API class.</summary>
        ''' <param name="appDbCredentials">Application database credentials.</param>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            ' the appDbCredentials variable will be null when object built by code generation. When initiated by a user, the credentials must be supplied.
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>Process records in the client bonded redemption table, based on a bonded product pick list, and insert bonded stock sale details, and update the current stock quantities for individual bond and product combinations.</summary>
        ''' <param name="BondedPickListID">Primary key of the bonded product pick list record.</param>
        Public Function Execute(
         Optional ByVal BondedPickListID As Int32? = Nothing
         ) As ProcResult


            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Stamped before any work, so a call that fails still counts as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' add parameters
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))


                ' execute proc
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_ProcessBondedPickList_ClientBondedRedemption",
                    .RootName = "BondedPickList_ClientBondedRedemption",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' Hidden again in the outer Finally, so the indicator is cleared however the call
                ' ends. The null-conditional makes both steps do nothing when no handler is set.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                ' Taken before the connection opens, so the timing passed to Finalise includes
                ' connect time. Ticks are 100 ns units: 10,000,000 ticks is one second.
                Dim startTicks As Int64 = DateTime.Now.Ticks
                _infoMessage = New StringBuilder

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a general Exception, which is caught below and
                        ' returned in the result, not raised to the caller.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_ClientBondedRedemption)
                        .CommandText = procResult.ProcName
                        .Parameters.AddRange(parameters.ToArray())

                        ' Attach Proc_InfoMessage event to capture the debug messages from the stored procedure
                        ' Attached before ExecuteNonQuery so that PRINT output sent during
                        ' execution is captured. The handler sits on the connection, not the
                        ' command, so it must be removed in Finally.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        ' No result set is read here; the outcome is gathered by Finalise.
                        .ExecuteNonQuery()
                    End With

                    ' obtain the output parameter after the command has been executed
                    procResult.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ' SqlException must be caught before Exception. With the order swapped,
                    ' database errors would reach the general branch and lose their own argument
                    ' slot in Finalise.
                    procResult.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Append debug information messages
                    procResult.Information = _infoMessage
                    ' Delete the attached event so that it will not impact other events
                    If cmd.Connection IsNot Nothing Then
                        ' Connection is Nothing when opening failed, because it is only assigned
                        ' after a successful open.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs in Finally, so the related caches are cleared after a failed run as
                    ' well as a successful one, and before the connection closes.
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' close connection
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    ' Dispose follows CloseConn on every path.
                    conn.Dispose()
                End Try
                ' Errors arrive here inside procResult. Only exceptions raised from the Finally
                ' blocks reach the caller.
                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try


        End Function
        ''' <summary>
        ''' Each server message is appended on its own line to the builder created for the current
        ''' call.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            ' This handler is for debug purpose, which get the PRINTed message in stored procedure 
            ' and appends it into a Stringbuilder
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each list is emptied whole, whatever ids it holds. A cache left off this list keeps
            ' its entries after the procedure changes stock, pick list or order data.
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
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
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
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
