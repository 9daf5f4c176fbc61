' Calls the usp_ProcessClientPrice_Insert stored procedure with a client ID, a product ID and a
' price, and returns a ProcResult describing the outcome. Execute builds the parameters, opens a
' connection from the stored credentials, and runs the procedure. While it runs, Proc_InfoMessage
' gathers server info messages into a shared builder, which is then copied to the result. Failures
' inside the call are recorded in the result rather than thrown. Afterwards, CacheExpiry clears
' the cache lists of many other data-layer silos, whether or not the call succeeded.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientPrice_Insert

    Public Class API

        ''' <summary>
        ''' Set once in the constructor and read on every Execute to open the connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with a fresh builder at the start of each Execute call and filled by
        ''' Proc_InfoMessage, so it only holds messages from the most recent call.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        ''' <summary>
        ''' Starts empty in the constructor; nothing in this class adds to it, and it is only read
        ''' by the CacheExists indexer.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        ''' <summary>
        ''' Declared as the default property, so a caller can write instance(id) to test an ID;
        ''' every call scans the whole collection.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' The cache name matches the RootName given to each ProcResult below.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "ClientPrice_Insert"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each argument is optional and defaults to Nothing; the value is passed to
        ''' ParameterHelper as it stands, with no check here.
        ''' </summary>
        Public Function Execute(
            Optional ByVal ClientID As Integer? = Nothing,
            Optional ByVal ItemPrice As Decimal? = Nothing,
            Optional ByVal ProductID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' Stamped before any other work, so the activity time moves forward even when the call
            ' later fails.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' ClientID and ProductID are sent as Int and ItemPrice as Money, in the same order
                ' the procedure is called with.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

                ' The same parameter list is attached to the result and added to the command
                ' below, so the result records exactly what was sent.
                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessClientPrice_Insert",
                    .RootName = "ClientPrice_Insert",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }

                ' The null-conditional call does nothing when no handler is assigned; the outer
                ' Finally hides it again on every exit path.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                Dim cmd As New SqlCommand
                ' Taken before the connection opens, so the span given to Finalise begins before
                ' connection setup.
                Dim startTicks As Long = DateTime.Now.Ticks

                _infoMessage = New Text.StringBuilder

                Try

                    ' A failed open is turned into an exception carrying the connection's error
                    ' text, which the general Catch below records in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                          _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New System.Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure, keyed by the enum member for this
                    ' insert.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientPrice_Insert)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs reach _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    ' ExecuteNonQuery returns nothing the code reads here; success is signalled by
                    ' calling Finalise with no exception arguments.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' SqlException is caught first so it goes into its own Finalise argument; any
                    ' other exception goes into the argument before it.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set on every path, so messages received before a failure are still returned.
                    result.Information = _infoMessage
                    ' If the open failed, cmd.Connection was never assigned and no handler was
                    ' added, so the removal is skipped.
                    If (cmd.Connection IsNot Nothing) Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs in Finally, so the related caches are cleared even when the insert
                    ' failed or never reached the server.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' The result is returned for both success and caught failure; only an exception
                ' raised while building the parameters leaves without one.
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Raised for server info messages on the connection; each one is added as its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Used by the Execute method above, after every call, to drop cached data from many other
    ''' data-layer silos.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the CacheItemList of each listed silo in turn, with no condition and no check of
        ''' what each one holds.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The list covers bonded stock, client and product prices, movements, products,
            ' purchase and sales order lines, stock takes, stock targets and supplier prices.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Product.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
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
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' This is the last silo cleared; a silo not named in this list keeps its cached items
            ' after a client price insert.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
