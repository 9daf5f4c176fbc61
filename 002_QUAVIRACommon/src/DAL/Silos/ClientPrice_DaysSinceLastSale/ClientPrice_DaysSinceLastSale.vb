' Runs the usp_ProcessClientPrice_DaysSinceLastSale stored procedure with no parameters, then
' empties a fixed set of other data-layer caches. API.Execute opens a connection with the
' credentials given to its constructor. While the command runs, Proc_InfoMessage collects the
' server's info messages into a StringBuilder, and the outcome, timing and any error are recorded
' on the returned ProcResult. CacheExpiry.ExpireProcessRelatedCache is called from Execute's inner
' Finally, so the caches are cleared whether the procedure succeeded or failed. The Fields module
' holds the column names used for ClientPrice.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientPrice_DaysSinceLastSale
    Public Class API

        ''' <summary>
        ''' Set once in the constructor and read on each Execute to open the connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Replaced by a new builder at the start of each Execute and handed to the result in the
        ''' Finally; Proc_InfoMessage appends to whichever builder is current on this instance.
        ''' </summary>
        Private _infoMessage As StringBuilder
        ''' <summary>
        ''' Cache entries for this silo, which CacheExists searches by CacheItemID; Execute neither
        ''' adds to this list nor clears it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ClientPrice_DaysSinceLastSale"

        ''' <summary>
        ''' This is the class's default property, so api(id) reads as a cache check; an empty list
        ''' gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Dim Count As Integer = (From item In Me.CacheItemList Where item.CacheItemID = id).Count
                Return Count > 0
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Errors from opening or running the command are caught and passed to Finalise rather than
        ''' rethrown, so the caller reads success or failure from the returned ProcResult. The outer
        ''' Try exists so the hourglass is hidden even if setup throws.
        ''' </summary>
        Public Function Execute() As Framework.ProcResult
            Dim result As Framework.ProcResult
            Dim parameters As New List(Of SqlParameter)
            ' Stays Nothing; Finalise receives it as the user name on every path.
            Dim webUserName As String = Nothing
            ' Updated before any work, so the activity time changes even when the call fails.
            RENNONOR.LastActivityDateTime = DateTime.Now


            Try

                ' parameters stays empty. The same list is kept on the result and added to the
                ' command.
                result = New Framework.ProcResult With {.ProcName = "usp_ProcessClientPrice_DaysSinceLastSale", .RootName = "ClientPrice_DaysSinceLastSale",
                    .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' The ?. operator skips the call when no delegate is set; the matching hide is in
                ' the outer Finally.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Both are created before the inner Try so that its Finally can reach them.
                Dim conn As New Framework.Connection
                Dim cmd As New SqlCommand

                ' Taken before OpenConn, so any duration Finalise works out from it includes the
                ' time spent connecting.
                Dim startTicks As Long = Date.Now.Ticks
                ' A fresh builder for each run, so messages from an earlier run do not carry over
                ' into this result.
                _infoMessage = New StringBuilder

                Try

                    'Open Database Connection and set SQL Command Objects
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an ordinary Exception carrying ConnectionError,
                        ' and the general Catch below passes it to Finalise.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' The timeout comes from the per-procedure setting looked up by this
                        ' procedure's enum value.
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientPrice_DaysSinceLastSale)
                        .CommandText = result.ProcName

                        .Parameters.AddRange(parameters.ToArray)

                        'Set up the event handler
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        'Execute the SQL Statement
                        cmd.ExecuteNonQuery()

                        ' This is the success path, so both exception arguments are Nothing; the
                        ' two Catch blocks below each fill a different exception slot.
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    End With

                Catch SQLEx As SqlException
                    ' SqlException is caught first because it is also an Exception; if the Catch
                    ' order were swapped, SQL errors would reach Finalise in the general-exception
                    ' slot.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, SQLEx, False)

                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Assigned in the Finally, so messages gathered before a failure are still
                    ' returned to the caller.
                    result.Information = _infoMessage
                    ' cmd.Connection is still Nothing when OpenConn failed before the With block
                    ' ran, so the handler is removed only when it could have been added.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on success and failure alike, and before the connection is closed.
                    Call CacheExpiry.ExpireProcessRelatedCache()

                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
        ''' <summary>
        ''' Called for each info message the server sends on the open connection during the command;
        ''' each message becomes one line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Holds no state; Execute calls its one method from the inner Finally.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Expires cached data that is related to other processes.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each call empties one silo's shared CacheItemList in place; a silo not listed here
            ' keeps its entries after the process runs.
            Call RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            Call RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            Call RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            Call RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            Call RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            Call RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            Call RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub

    End Class

End Namespace

Namespace DAL.Silos.ClientPrice
    ''' <summary>
    ''' Column names used for ClientPrice, with each field's value matching its own name.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTPRICEID As String = "CLIENTPRICEID"
        Public CLIENTRESALEPRICE As String = "CLIENTRESALEPRICE"
        Public ITEMPRICE As String = "ITEMPRICE"
        Public PRODUCTID As String = "PRODUCTID"
        Public REFNO As String = "REFNO"
    End Module
End Namespace
