Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Sales orders as the screens save and read them (Sales Orders, Sales Order Details, Pending Sales,
''' Generate All Statements, gift vouchers), through the data layer, the SQL Server stand-in and the
''' database, as the seeded administrator. Each test adds its own client and orders.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class SalesTests

    ''' <summary>
    ''' Integration tests that drive sales orders, lines, credit lines, receipts, statements,
    ''' delivery costs and stock movements through RENNONOR.DataLayer against a live database, then
    ''' read the results back through the Get calls the screens use. Each test opens its own
    ''' connection through Open, builds its rows with the helpers below or with direct SQL on the
    ''' open connection, asserts, and closes the connection in Finally. Saved is the common gate: it
    ''' fails the test on an unsuccessful result and hands back the new row's ID, which later calls
    ''' chain on. RENNONOR.DataLayer is one shared member that every test replaces, so the class
    ''' sits in a named xUnit collection and xUnit runs none of that collection's tests in parallel.
    ''' SERVER is the host Open connects to with the seeded admin login.
    ''' </summary>
    Private Const SERVER As String = "sqlserver.example"

    ''' <summary>
    ''' Every test calls this first and pairs it with CloseConn in its Finally block, so a failing
    ''' assertion still releases the connection before the next test replaces the shared data layer.
    ''' </summary>
    Private Shared Sub Open()
        ' A fresh AppDBService each time means nothing from an earlier test's connection or state
        ' carries over into this one.
        RENNONOR.DataLayer = New AppDBService()
        ' Logs in as the namespace's admin user; if OpenConn returns False the connection's
        ' ConnectionError becomes the failure message, so the test stops here rather than failing
        ' later with a less useful error on a closed connection.
        Assert.True(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
    End Sub

    ''' <summary>
    ''' Gate for every save or execute whose return value a later step needs. An unsuccessful
    ''' ProcResult fails the test with its ExtendedErrorMessage; otherwise ReturnValue is converted
    ''' to Integer. Saves return the new row's ID this way, ClientStatement_Generate returns the
    ''' statement ID, and SalesOrder_AddFromClientPrice returns the generated order's ID.
    ''' </summary>
    Private Shared Function Saved(result As Framework.ProcResult) As Integer
        Assert.True(result.Success, result.ExtendedErrorMessage)
        Return CInt(result.ReturnValue)
    End Function

    Private Shared Function NewClient(clientTypeID As Integer, Optional isSentStatements As Boolean = False, Optional isWWAgency As Boolean = False) As Integer
        ' The name is made unique with the first eight hex digits of a new GUID ("N" format has no
        ' hyphens), because tests leave their clients behind and later runs must not collide. The
        ' client type goes in the sixth place, isSentStatements in the eighteenth and isWWAgency
        ' in the twenty-second. Tests that need a discount, a price group or credit terms call
        ' Client.Save directly with the same layout.
        Return Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, Nothing, clientTypeID,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, isSentStatements, Nothing, Nothing, Nothing, isWWAgency, Nothing, Nothing))
    End Function

    Private Shared Function NewOrder(clientID As Integer) As Integer
        ' Ninth argument Nothing makes a new order; the delivery margin test passes an existing
        ' order's ID in that place to resave it. The eleventh is the order's stock type, where the
        ' bonded test passes Constants.Enums.StockType.Bonded and NewOrder passes 1. Everything
        ' else is left to what the save fills in, which several tests then check.
        Return Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
    End Function

    ''' <summary>A gift voucher line on the order; returns the line (the voucher number).</summary>
    Private Shared Function AddGiftVoucher(salesOrderID As Integer) As Integer
        ' Every voucher line is for 20.00, and later expectations rely on that figure: a client
        ' balance of 20, 20 left unallocated after a cancel, and a refund read back as -20. The
        ' returned line ID doubles as the voucher number the voucher search and receipts use.
        Return Saved(RENNONOR.DataLayer.SalesOrderLine_GiftVoucher.Save(20D, Nothing, salesOrderID, Nothing, Nothing))
    End Function

    Private Shared Sub Confirm(salesOrderID As Integer)
        ' Only success matters here, so the result is checked directly rather than through Saved,
        ' which would also convert the return value.
        Dim result = RENNONOR.DataLayer.SalesOrder_Confirm.Execute(salesOrderID)
        Assert.True(result.Success, result.ExtendedErrorMessage)
    End Sub

    Private Shared Sub DispatchAll(salesOrderID As Integer)
        ' Dispatches the whole order as a sale in one call; in these tests this is the step that
        ' moves stock out and takes a confirmed order off the pending list.
        Dim result = RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(IsSaleProcess:=True, SalesOrderID:=salesOrderID)
        Assert.True(result.Success, result.ExtendedErrorMessage)
    End Sub

    Private Shared Function Ids(data As DataTable, column As String) As List(Of Integer?)
        ' Each row's value is read as Integer?, so a null cell becomes Nothing instead of
        ' throwing. Row order is kept, which is why callers compare against arrays of Integer?
        ' built with CType and why the list-order assertions are meaningful.
        Return data.AsEnumerable().Select(Function(row) row.Field(Of Integer?)(column)).ToList()
    End Function

    <Fact>
    Public Sub ASavedOrderKeepsItsClientsType()
        ' The same shape recurs in every test: open, build its own client and orders, assert, and
        ' close the connection in Finally even when an assertion throws.
        Open()
        Try
            ' Client type 3 is the type expected to read back as "Trade" below.
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)

            Dim order = RENNONOR.DataLayer.SalesOrder.Get(salesOrderID)
            Assert.Equal("Trade", order.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CLIENTTYPENAME))
            ' Filtered by the fresh client and by type 3, the list must hold exactly this one
            ' order; an extra row or a missing one fails the sequence equality.
            Dim byType = RENNONOR.DataLayer.SalesOrder_List.Get(ClientID:=clientID, ClientTypeID:=3)
            Assert.Equal({CType(salesOrderID, Integer?)}, Ids(byType.Data, Silos.SalesOrder_List.Fields.SALESORDERID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ANewOrderTakesItsClientsDefaultDiscount()
        Open()
        Try
            ' The fifteenth argument 0.05 is the client's discount held as a fraction; the
            ' assertion below expects the new order to store it as the percent 5, i.e. 0.05 x 100.
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, Nothing, 3,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.05D, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))
            Dim salesOrderID = NewOrder(clientID)

            ' The client's Discount 5% is the order's Default Disc Percent 5.00.
            Assert.Equal(CType(5D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DEFAULTDISCPERCENT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderHoldingOnlyACreditLineHasALineItem()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' The voucher line on a first order is what the credit line below refers back to; the
            ' second order holds nothing but that credit line.
            Dim voucherLineID = AddGiftVoucher(NewOrder(clientID))
            Dim returnOrderID = NewOrder(clientID)
            ' A credit of 20 inc VAT for 1 item, where 16.67 exc VAT and 3.33 VAT add back to that
            ' 20. The last two arguments tie the credit to the return order and to the sold
            ' voucher line.
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(20D, 1D, 16.67D, 20D, 3.33D, 4, Nothing, Nothing, Nothing, Nothing, Nothing, returnOrderID, voucherLineID))

            ' Sales Order Details shows Process for it, and Process takes back a returned line's stock.
            Assert.True(RENNONOR.DataLayer.SalesOrder.Get(returnOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASLINEITEM))
            ' Both the order's Get and the editor's Get must report a line item even though the
            ' order has no sales line, since either read can decide whether Process is offered.
            Assert.True(RENNONOR.DataLayer.SalesOrder_Editor.Get(returnOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder_Editor.Fields.HASLINEITEM))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ACreditLinesShortNotesInSalesOrderDetailsAreItsOwnNotes()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            ' Inserts a bare active product on the open connection and reads the new ID back from
            ' RETURNING via ExecuteScalar; many tests repeat this insert so each has a product no
            ' other test touches.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' A duty paid line with case size 1, 2 items at 15.00 and a note of its own, so the
            ' credit line below has a different note to be told apart from.
            Dim lineID = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(1, 15D, 15D, 2D, "SalesTests line note", productID, salesOrderID, Nothing, 2D, Nothing, Nothing, Nothing))
            ' The credit line carries its own note and points at both the order and the line it
            ' credits, so the grid has two notes it could show.
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(15D, 2D, 25D, 30D, 5D, 5, "SalesTests credit note", Nothing, productID, Nothing, Nothing, salesOrderID, lineID))

            Dim credits = RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.Get(salesOrderID).Data
            ' The order holds one credit line, so the first grid row is it; a grid that showed the
            ' credited line's note here instead would fail.
            Assert.Equal("SalesTests credit note", credits.Rows(0).Field(Of String)(Silos.SalesOrderCreditLine_GridLIst.Fields.SHORTNOTES))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ASavedCreditLineGivesItsEditorTheOrdersClient()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim voucherLineID = AddGiftVoucher(NewOrder(clientID))
            Dim returnOrderID = NewOrder(clientID)
            ' The credit line's own ID is kept so its editor read can be checked below.
            Dim creditLineID = Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(20D, 1D, 16.67D, 20D, 3.33D, 4, Nothing, Nothing, Nothing, Nothing, Nothing, returnOrderID, voucherLineID))

            ' The Credit Line editor shows a saved line's Client Name and Client from the line's Get: the order's client.
            Dim creditLine = RENNONOR.DataLayer.SalesOrderCreditLine.Get(SalesOrderCreditLineID:=creditLineID)
            ' The client comes from the order the credit line sits on, since the credit line save
            ' was given no client.
            Assert.Equal(CType(clientID, Integer?), creditLine.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.CLIENTID))
            ' Compared with the order's own CLIENTNAME rather than a literal, because NewClient
            ' gives every client a random name.
            Assert.Equal(RENNONOR.DataLayer.SalesOrder.Get(returnOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.CLIENTNAME),
                creditLine.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.CLIENTNAME))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub DispatchingAllOfAReturnWithNoSalesLinesIsNoError()
        Open()
        Try
            Dim clientID = NewClient(2)
            Dim voucherLineID = AddGiftVoucher(NewOrder(clientID))
            Dim returnOrderID = NewOrder(clientID)
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(20D, 1D, 16.67D, 20D, 3.33D, 4, Nothing, Nothing, Nothing, Nothing, Nothing, returnOrderID, voucherLineID))
            ' Confirmation comes before DispatchAll, as in the pending sales test. No assertion
            ' follows the dispatch: the test passes if dispatching an order holding only a credit
            ' line reports success inside DispatchAll.
            Confirm(returnOrderID)

            ' A shop's Process ticks Mark All Items As Dispatched, so the return's processing dispatches its order.
            DispatchAll(returnOrderID)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheAnonymousClientHasADefaultOrderContact()
        Open()
        ' Client 1 must exist in the seeded data; the check only needs a non-null default contact
        ' ID, not a particular one.
        Try
            ' Add Sales Order starts on client 1 with its order contact locked to this default.
            Assert.NotNull(RENNONOR.DataLayer.Contact_ClientDefault.Get(1).GetSingleValue(Of Integer?)(Silos.Contact_ClientDefault.Fields.CONTACTID, False))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheClientsProductListHoldsTheProductsOnItsOrders()
        Open()
        Try
            Dim clientID = NewClient(2)
            Dim salesOrderLineID = AddGiftVoucher(NewOrder(clientID))
            ' The voucher line's product, read by line ID with no order filter, is the product the
            ' client's product list must include.
            Dim productID = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, salesOrderLineID).GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.PRODUCTID)

            Dim products = RENNONOR.DataLayer.Product_ByClientID.Get(False, clientID)

            ' The list call itself must succeed before its rows are searched.
            Assert.True(products.Success, products.ExtendedErrorMessage)
            ' Contains rather than equality, since the list may hold other products for the
            ' client.
            Assert.Contains(productID, Ids(products.Data, Silos.Product_ByClientID.Fields.PRODUCTID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub PendingSalesAreConfirmedLinesWithSomethingLeftToSend()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            AddGiftVoucher(salesOrderID)
            ' A lambda so each call re-reads the pending list, letting the three checks below see
            ' the order before confirmation, after it and after dispatch.
            Dim pending = Function() Ids(RENNONOR.DataLayer.SalesOrderLine_PendingList.Get().Data, Silos.SalesOrderLine_PendingList.Fields.SALESORDERID)

            ' A line waiting to be sent is not pending while its order is still unconfirmed.
            Assert.DoesNotContain(salesOrderID, pending())
            Confirm(salesOrderID)
            ' Confirmation alone puts the order on the list.
            Assert.Contains(salesOrderID, pending())
            DispatchAll(salesOrderID)
            ' Once every line is dispatched nothing is left to send, so the order drops off again.
            Assert.DoesNotContain(salesOrderID, pending())
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheSaleNoFilterFindsEachOrder()
        Open()
        Try
            Dim clientID = NewClient(2)
            ' Three orders for one client; each must be found by its own number and by nothing
            ' else.
            Dim salesOrderIDs = {NewOrder(clientID), NewOrder(clientID), NewOrder(clientID)}

            For Each salesOrderID In salesOrderIDs
                Dim found = RENNONOR.DataLayer.SalesOrder_List.Get(SalesOrderNo:=salesOrderID)
                ' The filter's order number is the order's ID, so the sequence equality fails if
                ' the filter also returned one of the other orders.
                Assert.Equal({CType(salesOrderID, Integer?)}, Ids(found.Data, Silos.SalesOrder_List.Fields.SALESORDERNO))
            Next
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub GenerateAllGivesEachStatementTheUsersDepot()
        Open()
        ' Read before Try so that Finally can put the shared admin user's location back even if a
        ' later step fails; otherwise every later test in the collection would run with the test
        ' depot as the admin's current location.
        Dim adminID = RENNONOR.DataLayer.DBUser_ByUserName.Get("admin").GetSingleValue(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID)
        Dim formerLocationID = RENNONOR.DataLayer.DBUser.Get(adminID, False).GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID)
        Try
            ' A new depot under a unique name; its ID is what the generated statement must carry.
            Dim locationID = Saved(RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, "Test depot " & Guid.NewGuid().ToString("N").Substring(0, 8), 1, Nothing, Nothing, Nothing))
            ' The admin's current location is what statement generation is expected to copy onto
            ' each statement.
            Assert.True(RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute(locationID, adminID).Success)
            ' isSentStatements True so that generating for all clients includes this one.
            Dim clientID = NewClient(3, isSentStatements:=True)
            Dim salesOrderID = NewOrder(clientID)
            AddGiftVoucher(salesOrderID)
            Confirm(salesOrderID)

            ' Nothing for both arguments generates for every client rather than one, the path
            ' Generate All Statements takes.
            Assert.True(RENNONOR.DataLayer.ClientStatement_Generate.Execute(Nothing, Nothing).Success)

            ' The client is new, so its only statement is the one just generated.
            Dim statementID = RENNONOR.DataLayer.ClientStatement_List.Get(ClientID:=clientID).GetSingleValue(Of Integer?)(Silos.ClientStatement_List.Fields.CLIENTSTATEMENTID)
            Assert.Equal(locationID, RENNONOR.DataLayer.ClientStatement.Get(statementID).GetSingleValue(Of Integer?)(Silos.ClientStatement.Fields.LOCATIONID))
        Finally
            ' Restores the location read before Try, for the next test that runs as the admin
            ' user.
            RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute(formerLocationID, adminID)
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheStatementListGivesAnAgedDebtInPoundsAndPence()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            Saved(RENNONOR.DataLayer.SalesOrderLine_GiftVoucher.Save(12.5D, Nothing, salesOrderID, Nothing, Nothing))
            ' The invoice date exists only once the order is confirmed, as the month-end test
            ' reads it after Confirm, so the date change below must come after this call and
            ' before generation.
            Confirm(salesOrderID)
            ' Invoiced 40 days ago, so the debt falls in the 30-60 days band.
            Using command As New SqlClient.SqlCommand("UPDATE dbo.salesorder SET invoicedate = current_date - 40 WHERE salesorderid = " & salesOrderID, RENNONOR.DataLayer.DBConnection.Conn)
                ' The update moves the invoice date back 40 days so the 12.50 lands in the 30-60
                ' days column instead of the current one; the order ID is an Integer, so
                ' concatenating it builds the WHERE clause.
                command.ExecuteNonQuery()
            End Using
            ' Generating for this client only, after the date change, so the statement ages the
            ' debt from the moved date.
            Saved(RENNONOR.DataLayer.ClientStatement_Generate.Execute(clientID))

            ' Read as the list's grid reads it (30-60 days, shown in pounds and pence).
            Dim statement = RENNONOR.DataLayer.ClientStatement_List.Get(ClientID:=clientID)
            ' The whole 12.50 voucher must appear as the aged amount, read as a Decimal from the
            ' list's first row.
            Assert.Equal(12.5D, CDec(statement.Data.Rows(0)(Silos.ClientStatement_List.Fields.AGE30DAYS)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AStatementNamesEachInvoiceByTheNumberTheInvoiceCarries()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            Saved(RENNONOR.DataLayer.SalesOrderLine_GiftVoucher.Save(12.5D, Nothing, salesOrderID, Nothing, Nothing))
            Confirm(salesOrderID)
            ' Generating for one client returns the new statement's ID through Saved. The
            ' statement's invoice text is "SO" followed by the order ID, so order 812 would read
            ' "SO812".
            Dim statementID = Saved(RENNONOR.DataLayer.ClientStatement_Generate.Execute(clientID))

            ' The printed invoice's Invoice No is SO<order>, as in the statement's Invoice No column.
            Assert.Equal("SO" & salesOrderID, RENNONOR.DataLayer.ClientStatementSalesOrder.Get(statementID).GetSingleValue(Of String)(Silos.ClientStatementSalesOrder.Fields.SALESORDERNOTEXT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AMonthEndClientsInvoiceFallsDueItsCreditDaysAfterTheMonthEnd()
        Open()
        Try
            ' Differs from NewClient only in the 30 in the seventh place and the 2 in the ninth;
            ' the assertion below expects the due date 30 days after the end of the invoice's
            ' month, not after the invoice date.
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, Nothing, 3,
                30, Nothing, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))
            Dim salesOrderID = NewOrder(clientID)
            ' Confirming gives the order the invoice date the due date is counted from.
            Confirm(salesOrderID)

            ' Credit From Month End: 30 days from the end of the invoice's month.
            Dim order = RENNONOR.DataLayer.SalesOrder.Get(salesOrderID)
            ' The invoice date is read back rather than assumed, so the check holds whatever day
            ' the test runs.
            Dim invoiceDate = order.GetSingleValue(Of Date)(Silos.SalesOrder.Fields.INVOICEDATE)
            ' Last day of the invoice's month: the first of that month, one month on, one day
            ' back. An invoice on the 10th of a 30-day month gives the 30th, and the due date
            ' expected below is 30 days after that.
            Dim monthEnd = New Date(invoiceDate.Year, invoiceDate.Month, 1).AddMonths(1).AddDays(-1)
            Assert.Equal(monthEnd.AddDays(30), order.GetSingleValue(Of Date)(Silos.SalesOrder.Fields.INVOICEDUEDATE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AStatementsPaymentsTotalTakesARefundOffAsItsPaymentsSummaryDoes()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' A BACS receipt of 50 and a BACS refund of 2, neither allocated.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(clientID, Nothing, False, Nothing, 4, 50D, Nothing, Nothing, Nothing, Nothing))
            ' Third argument False makes the first a receipt and True here a refund; 4 is the
            ' payment method the comment calls BACS, and with no order or voucher given both stay
            ' unallocated.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(clientID, Nothing, True, Nothing, 4, 2D, Nothing, Nothing, Nothing, Nothing))
            ' Generating for this client returns the statement ID the two reads below use.
            Dim statementID = Saved(RENNONOR.DataLayer.ClientStatement_Generate.Execute(clientID))

            ' The statement's Payments grid sums the unallocated amounts.
            Dim receipts = RENNONOR.DataLayer.ClientStatementReceipt.Get(statementID)
            ' Sums the statement's Payments grid; the 50 and the 2 only come to 48 if the refund's
            ' row is negative.
            Dim total = receipts.Data.AsEnumerable().Sum(Function(row) CDec(row(Silos.ClientStatementReceipt.Fields.UNALLOCATEDAMT)))
            ' The statement's stored receipt total must match the grid: 50 - 2 = 48.
            Assert.Equal(48D, CDec(RENNONOR.DataLayer.ClientStatement.Get(statementID).GetSingleValue(Of Decimal?)(Silos.ClientStatement.Fields.RECEIPTTOTAL)))
            Assert.Equal(48D, total)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheSalesAnalysisEmailListHoldsAnOrdersContactOnceWhateverItsLines()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            AddGiftVoucher(salesOrderID)
            ' A second voucher line on the same order, so a list built per line would give two
            ' rows.
            AddGiftVoucher(salesOrderID)

            Dim emailList = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.Get(ClientID:=clientID)
            ' One row despite two lines: the order's contact is listed once.
            Assert.Equal(1, emailList.Data.Rows.Count)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnAgencyClientsOrderIsSoldFromTheAgencyDepotThatNoOtherDepotListHolds()
        Open()
        Try
            ' An agency client of type 2, the case the sale depot list is filtered for.
            Dim clientID = NewClient(2, isWWAgency:=True)
            ' The Sale Depot list as Add Sales Order fills it for the client (SalesOrder Editor, IsWWAgency_TextChanged).
            Dim client = RENNONOR.DataLayer.Client_SimpleList.Get(clientID, False)
            ' The fourth and fifth flags come from the client's ISNOTWWAGENCY and ISWWAGENCY
            ' values, exactly as the order editor fills its list, so for this client the agency
            ' flag is set; the other flags match the calls below.
            Dim saleDepots = RENNONOR.DataLayer.Location_SimpleList.Get(True, False, True, client.GetSingleValue(Of Boolean)(Silos.Client_SimpleList.Fields.ISNOTWWAGENCY, True),
                                                                        client.GetSingleValue(Of Boolean)(Silos.Client_SimpleList.Fields.ISWWAGENCY, True), False, True, False)
            ' FirstOrDefault on a list of Integer? yields Nothing when the list is empty, which
            ' the NotNull check turns into a failure.
            Dim depotID = Ids(saleDepots.Data, Silos.Location_SimpleList.Fields.LOCATIONID).FirstOrDefault()
            Assert.NotNull(depotID)

            ' The eighth argument is the sale location, read back below as SALELOCATIONID.
            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, 3, Nothing, Nothing, depotID, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            Assert.Equal(depotID, RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALELOCATIONID))
            ' Another client's Sale Depot list and the users' depot list (DBUser Editor) leave it out.
            Assert.DoesNotContain(depotID, Ids(RENNONOR.DataLayer.Location_SimpleList.Get(True, False, True, True, False, False, True, False).Data, Silos.Location_SimpleList.Fields.LOCATIONID))
            ' Above, the same call with the agency flags reversed, as for any other client; here
            ' the sixth flag is also True, the variant the comment ties to the users' depot list.
            ' The agency depot must be absent from both.
            Assert.DoesNotContain(depotID, Ids(RENNONOR.DataLayer.Location_SimpleList.Get(True, False, True, True, False, True, True, False).Data, Silos.Location_SimpleList.Fields.LOCATIONID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AGiftVoucherSoldToARetailClientCanBeSelectedOnAReceipt()
        Open()
        Try
            ' An order generated from client prices for a new type 2 client; its parent client
            ' type must read back as 1.
            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder_AddFromClientPrice.Execute(NewClient(2)))
            Assert.Equal(1, RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.PARENTCLIENTTYPEID))

            ' The voucher number is the line ID AddGiftVoucher returns.
            Dim voucherNo = AddGiftVoucher(salesOrderID)
            Confirm(salesOrderID)
            DispatchAll(salesOrderID)

            ' Nothing as the search text: the unfiltered voucher search must include the confirmed
            ' and dispatched voucher.
            Dim vouchers = RENNONOR.DataLayer.VoucherNo_Search.Get(Nothing)
            Assert.Contains(CType(voucherNo, Integer?), Ids(vouchers.Data, Silos.VoucherNo_Search.Fields.VOUCHERNO))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub


    <Fact>
    Public Sub ProcessOrderOffersNoGiftVoucherPaymentAsItCannotNameTheVoucher()
        Open()
        Try
            ' Process Order's Payment In Full saves a receipt with no voucher no., so a voucher paid that way would keep its value.
            Dim methods = RENNONOR.DataLayer.PaymentMethod.Get(False, False, True)
            ' The three flags above pick the list Process Order's payment box uses; gift voucher
            ' is compared as Integer? because Ids returns nullable values.
            Assert.DoesNotContain(CType(Constants.Enums.PaymentMethod.GiftVoucher, Integer?), Ids(methods.Data, Silos.PaymentMethod.Fields.PAYMENTMETHODID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub
    <Fact>
    Public Sub ALineSavedAsTheSalesLinesGridSavesItCountsInTheOrdersTotals()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())

            ' No case size, 2 items at 21.00 with no discount: 2 x 21 = 42 inc VAT.
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 21D, 21D, 2D, Nothing, productID, salesOrderID, Nothing, 2D, Nothing, Nothing, Nothing))

            ' The order total is read straight after the line save, with no separate totals call
            ' in between.
            Assert.Equal(CType(42D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.NETTOTALINCVAT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheVCISCasePriceOfADutyPaidLineIsExcVAT()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            ' Same bare product insert as elsewhere, giving this test a product of its own.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' A case of 6 at 12.00 inc VAT (the duty paid price) is 72.00 inc VAT, 60.00 exc VAT.
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(6, 12D, 12D, 6D, Nothing, productID, salesOrderID, Nothing, 6D, Nothing, Nothing, Nothing))

            ' The VCIS list for the order holds the one line saved above.
            Dim lines = RENNONOR.DataLayer.SalesOrderLine_VCISList.Get(salesOrderID)
            ' 6 x 12.00 = 72.00 inc VAT, and 72 / 1.2 = 60.00, the exc VAT case price expected
            ' here.
            Assert.Equal(CType(60D, Decimal?), lines.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_VCISList.Fields.CASEPRICEEXCVAT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ASavedLineGivesTheLineEditorsItsWholeCasesAndLooseItems()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Case size 12 with 25 items in both quantity places.
            Dim lineID = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(12, 10D, 10D, 25D, Nothing, productID, salesOrderID, Nothing, 25D, Nothing, Nothing, Nothing))

            ' The editors work the items out again as cases * case size + extra: 25 of 12 is 2 + 1.
            Dim line = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, lineID)
            ' 25 \ 12 = 2 whole cases.
            Assert.Equal(CType(2D, Decimal?), line.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.BATCHQTY))
            ' 25 - 2 x 12 = 1 loose item.
            Assert.Equal(CType(1D, Decimal?), line.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.EXTRAQTY))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ALinesDiscountIsTheFractionTheLineEditorsTakeAndGivesBackItsPrice()
        Open()
        Try
            Dim clientID = NewClient(2)
            Dim salesOrderID = NewOrder(clientID)
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' List price 24, price 20, 1 item; no discount is passed, so the line derives it.
            Dim lineID = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 24D, 20D, 1D, Nothing, productID, salesOrderID, Nothing, 1D, Nothing, Nothing, Nothing))

            ' The editors show it "p4" and work the price out as list * (1 - discount).
            Dim disc = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, lineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.DISCPERCENT).Value
            ' (24 - 20) / 24 = 0.16666..., which rounds to 0.1667 at 4 places.
            Assert.Equal(0.1667D, Math.Round(disc, 4))
            ' Works from the unrounded fraction: 24 x (1 - 0.16666...) = 20. The rounded 0.1667
            ' would give 19.9992 and fail.
            Assert.Equal(20D, Math.Round(24D * (1 - disc), 4))

            ' The order's Default Disc Percent 10 comes to a new line's discount box as 0.1.
            Dim defaulted = Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, 10D, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' The order above was saved with 10 in the second place, its Default Disc Percent; the
            ' line lookup for it must hand that on as the fraction 0.1.
            Assert.Equal(CType(0.1D, Decimal?), RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, defaulted).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.DEFAULTDISCPERCENT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ADutyPaidOrdersDiscountIsExcVATForARetailClientAndIncVATForAPrivateOne()
        Open()
        Try
            ' One product shared by both orders the lambda below makes.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Builds a fresh client of the given type with one order and two discounted lines,
            ' then reads the order's total discount rounded to 2 places.
            Dim discount = Function(clientTypeID As Integer)
                               Dim salesOrderID = NewOrder(NewClient(clientTypeID))
                               ' 24 list and 20 price: 4 off inc VAT.
                               Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 24D, 20D, 1D, Nothing, productID, salesOrderID, Nothing, 1D, Nothing, Nothing, Nothing))
                               ' 15 list and 12 price: 3 off inc VAT, 7 in all.
                               Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 15D, 12D, 1D, Nothing, productID, salesOrderID, Nothing, 1D, Nothing, Nothing, Nothing))
                               Return Math.Round(RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALDISCAMT).Value, 2)
                           End Function

            ' Sales Order Details captions it "Discount Exc VAT" for a Retail client, "Discount Inc VAT" for a Private one.
            Assert.Equal(5.83D, discount(1))
            ' Type 1 above gives 7 / 1.2 = 5.8333, rounded to 5.83, the exc VAT figure; type 2
            ' here keeps the inc VAT 4 + 3 = 7.
            Assert.Equal(7D, discount(2))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ANewOrderTakesItsClientsMainInvoiceAndDeliveryAddressesAndListsThem()
        Open()
        Try
            Dim clientID = NewClient(2)
            ' The last two flags mark the address: False, True is invoice only; the next address,
            ' True, False, is delivery only.
            Dim invoiceID = Saved(RENNONOR.DataLayer.Address.Save("1 Invoice Street", Nothing, Nothing, Nothing, Nothing, Nothing, "SA1 1AA", "Leeds", clientID, False, True))
            Dim deliveryID = Saved(RENNONOR.DataLayer.Address.Save("2 Delivery Road", Nothing, Nothing, Nothing, Nothing, Nothing, "SA2 2BB", "York", clientID, True, False))
            ' The order is saved after both addresses exist, so it can pick them up.
            Dim salesOrderID = NewOrder(clientID)

            Dim order = RENNONOR.DataLayer.SalesOrder.Get(salesOrderID)
            Assert.Equal(CType(invoiceID, Integer?), order.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.INVOICEADDRESSID))
            Assert.Equal(CType(deliveryID, Integer?), order.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYADDRESSID))
            ' Each address must also appear in the order's own invoice and delivery address lists.
            Assert.Contains(CType(invoiceID, Integer?), Ids(RENNONOR.DataLayer.Address_SalesOrderInvoiceList.Get(salesOrderID).Data, Silos.Address_SalesOrderInvoiceList.Fields.ADDRESSID))
            Assert.Contains(CType(deliveryID, Integer?), Ids(RENNONOR.DataLayer.Address_SalesOrderDeliveryList.Get(salesOrderID).Data, Silos.Address_SalesOrderDeliveryList.Fields.ADDRESSID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderGeneratedFromClientPricesTakesItsClientsMainAddresses()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim invoiceID = Saved(RENNONOR.DataLayer.Address.Save("1 Invoice Street", Nothing, Nothing, Nothing, Nothing, Nothing, "SA1 1AA", "Leeds", clientID, False, True))
            Dim deliveryID = Saved(RENNONOR.DataLayer.Address.Save("2 Delivery Road", Nothing, Nothing, Nothing, Nothing, Nothing, "SA2 2BB", "York", clientID, True, False))
            ' An order generated from client prices must pick up the same main addresses as one
            ' saved through SalesOrder.Save.
            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder_AddFromClientPrice.Execute(clientID))

            Dim order = RENNONOR.DataLayer.SalesOrder.Get(salesOrderID)
            Assert.Equal(CType(invoiceID, Integer?), order.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.INVOICEADDRESSID))
            Assert.Equal(CType(deliveryID, Integer?), order.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYADDRESSID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub CalcDeliveryCostIsWhatTheOrdersMethodGivesForItsItemsAndAnOverrideComesFirst()
        Open()
        Try
            Dim salesOrderID = NewOrder(NewClient(2))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' One line of 14 items with no case size; 14 is the item count every delivery method
            ' below prices.
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 10D, 10D, 14D, Nothing, productID, salesOrderID, Nothing, 14D, Nothing, Nothing, Nothing))
            ' Saves a new delivery method of the given cost type and flat charge; the other
            ' figures (3, 1, 1.5, 2, 10, 6) are the same for every method, and the batch method's
            ' 20.50 comes from them.
            Dim method = Function(costTypeID As Integer, flat As Decimal?) Saved(RENNONOR.DataLayer.DeliveryMethod.Save(costTypeID, Nothing, "delivery Test " & costTypeID, flat, False, 3D, 1D, 1.5D, 2D, 10D, 6D))
            ' Cost type 1, priced per item by the item cost saved next.
            Dim itemMethodID = method(1, Nothing)
            ' 0.50 per item for the item method.
            Saved(RENNONOR.DataLayer.DeliveryItemCost.Save(Nothing, itemMethodID, 0.5D, 1))
            ' Cost type 3, priced by bands.
            Dim bandMethodID = method(3, Nothing)
            Saved(RENNONOR.DataLayer.DeliveryBandCost.Save(9D, Nothing, bandMethodID, 12))
            ' Two bands: 9 up to 12 items and 11 up to 24.
            Saved(RENNONOR.DataLayer.DeliveryBandCost.Save(11D, Nothing, bandMethodID, 24))
            ' Sets the order's delivery method and optional override, then reads the calculated
            ' cost the order now holds.
            Dim chosen = Function(methodID As Integer, override As Decimal?)
                             Saved(RENNONOR.DataLayer.SalesOrder_Delivery.Save(Nothing, Nothing, Nothing, Nothing, salesOrderID, Nothing, Nothing, Nothing, methodID, override, Nothing))
                             Return RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CALCDELIVERYCOST)
                         End Function

            ' 14 items: flat 7.50; 14 x 0.50; the band up to 24; two cases shipped (10 + 6), packed as 12 (3) and as up to 3 (1.50).
            Assert.Equal(CType(7.5D, Decimal?), chosen(method(4, 7.5D), Nothing))
            ' Above, the flat method of type 4 gives its flat 7.50; here per item gives 14 x 0.50
            ' = 7.
            Assert.Equal(CType(7D, Decimal?), chosen(itemMethodID, Nothing))
            ' 14 items pass the 12 band, so the up-to-24 band's 11 applies.
            Assert.Equal(CType(11D, Decimal?), chosen(bandMethodID, Nothing))
            ' Cost type 2 with an override of 4: the calculated cost is still the method's 20.50
            ' (10 + 6 shipping plus 3 + 1.50 packing, per the comment above), not the override.
            Assert.Equal(CType(20.5D, Decimal?), chosen(method(2, Nothing), 4D))
            ' The editor's composite cost puts the override first: 4, not 20.50.
            Assert.Equal(CType(4D, Decimal?), RENNONOR.DataLayer.SalesOrder_Editor.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder_Editor.Fields.COMPOSITEDELIVERYCOST))
            ' Choosing the band method again with no override clears the override.
            chosen(bandMethodID, Nothing)
            ' With no override the composite cost falls back to the calculated 11.
            Assert.Equal(CType(11D, Decimal?), RENNONOR.DataLayer.SalesOrder_Editor.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder_Editor.Fields.COMPOSITEDELIVERYCOST))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheDeliveryMarginIsTheChargeLessTheOrdersDeliveryCost()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            ' Item cost price 5 is the cost behind the goods margin: 14 x 5 = 70.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid, itemcostprice) VALUES ('SalesTests Wine', true, 1, 1, 5) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 10 at 24 and 4 at 15 inc VAT: goods 250 exc VAT at a cost of 70, a goods margin of 180; the batch method costs 20.50 for 14 items.
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 24D, 24D, 10D, Nothing, productID, salesOrderID, Nothing, 10D, Nothing, Nothing, Nothing))
            ' Goods: 10 x 24 + 4 x 15 = 300 inc VAT, 250 exc VAT; margin 250 - 70 = 180.
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 15D, 15D, 4D, Nothing, productID, salesOrderID, Nothing, 4D, Nothing, Nothing, Nothing))
            ' Cost type 2 with the same figures as the delivery cost test, where it costs 20.50
            ' for 14 items.
            Dim methodID = Saved(RENNONOR.DataLayer.DeliveryMethod.Save(2, Nothing, "delivery Test margin", Nothing, False, 3D, 1D, 1.5D, 2D, 10D, 6D))
            ' Sets the method with the given override, which then stands as the order's delivery
            ' cost.
            Dim delivery = Sub(override As Decimal?) Saved(RENNONOR.DataLayer.SalesOrder_Delivery.Save(Nothing, Nothing, Nothing, Nothing, salesOrderID, Nothing, Nothing, Nothing, methodID, override, Nothing))
            ' Reads the four margin columns from the client's order list in a fixed order, so one
            ' array comparison checks all four.
            Dim margins = Function()
                              Dim listed = RENNONOR.DataLayer.SalesOrder_List.Get(ClientID:=clientID)
                              Return {Silos.SalesOrder_List.Fields.DELIVERYMARGIN, Silos.SalesOrder_List.Fields.DELIVERYMARGINPERCENT, Silos.SalesOrder_List.Fields.MARGININCLDELIVERY, Silos.SalesOrder_List.Fields.MARGININCLDELIVERYPERCENT}.Select(Function(f) listed.GetSingleValue(Of Decimal?)(f)).ToArray()
                          End Function

            ' Override 4 and, so far, no delivery charge.
            delivery(4D)
            ' Delivery margin 0 - 4 = -4; its percent is Nothing with no charge to divide by;
            ' margin incl delivery 180 - 4 = 176, and 176 / 250 = 0.704.
            Assert.Equal(New Decimal?() {-4D, Nothing, 176D, 0.704D}, margins())
            ' Resaves the same order (its ID in the ninth place) with 10 in the third place, which
            ' the next figures show is the delivery charge.
            Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, 10D, Nothing, Nothing, Nothing, Nothing, Nothing, salesOrderID, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' 10 - 4 = 6 and 6 / 10 = 0.6; 180 + 6 = 186 over 250 + 10 = 260 gives 0.71538, stored
            ' as 0.7154.
            Assert.Equal(New Decimal?() {6D, 0.6D, 186D, 0.7154D}, margins())
            ' The order's own Get carries the same percent as the list.
            Assert.Equal(CType(0.7154D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.MARGININCLDELIVERYPERCENT))
            ' Clearing the override makes the method's 20.50 the cost.
            delivery(Nothing)
            ' 10 - 20.50 = -10.50.
            Assert.Equal(CType(-10.5D, Decimal?), margins()(0))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ALinesLookUpCountsTheStockAndOpenLinesOfTheOrdersStockType()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 118 duty paid at Unit, 120 bonded at Inv, and 6 open on a confirmed bonded order.
            Dim bondedOrderID = CInt(New System.Data.SqlClient.SqlCommand(
                "WITH cs AS (SELECT dbo.fn_movement_add(8, " & productID & ", 3, 1, 118), dbo.fn_movement_add(8, " & productID & ", 4, 3, 120))," &
                " o AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid) SELECT " & clientID & ", 3, 3, 4 FROM cs RETURNING salesorderid)" &
                " INSERT INTO dbo.salesorderline (salesorderid, productid, itemqty) SELECT salesorderid, " & productID & ", 6 FROM o RETURNING salesorderid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' The statement above adds stock with two fn_movement_add calls inside the cs CTE and
            ' inserts the order FROM cs, so the order and its 6-item line are created in the same
            ' statement as the stock and the line's order ID is returned. The lambda looks the
            ' product up against a given order.
            Dim lookUp = Function(salesOrderID As Integer) RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, salesOrderID)

            Dim dutyPaid = lookUp(NewOrder(clientID))
            ' A new duty paid order sees only the 118 duty paid units.
            Assert.Equal(CType(118, Integer?), dutyPaid.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_LookUpInfo.Fields.STOCKQTY))
            ' Null, not 0, when no open lines of the order's stock type exist.
            Assert.Null(dutyPaid.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_LookUpInfo.Fields.TOTALOUTSTANDINGQTY))
            Dim bonded = lookUp(bondedOrderID)
            ' The bonded order sees the 120 bonded units instead.
            Assert.Equal(CType(120, Integer?), bonded.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_LookUpInfo.Fields.STOCKQTY))
            ' And the 6 on its own confirmed, undispatched line.
            Assert.Equal(CType(6, Integer?), bonded.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_LookUpInfo.Fields.TOTALOUTSTANDINGQTY))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABrokingLinesLookUpCountsTheSellingClientsStock()
        Open()
        Try
            ' Three clients of type 3: the buyer, the order's selling client, and another seller
            ' whose stock must not count.
            Dim buyerID = NewClient(3), sellerID = NewClient(3), otherSellerID = NewClient(3)
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Broking stock at Unit: 4 of the order's selling client, 10 of another client.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(sellerID, Nothing, productID, 3, 4D, 2).Success)
            ' Above, 4 of the seller's; here 10 of another client's, both with 2 in the last
            ' place, matching the stocktypeid 2 of the broking order inserted next.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(otherSellerID, Nothing, productID, 3, 10D, 2).Success)
            ' Inserted directly so the order can carry a selling client and a dispatch location.
            Dim orderID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, sellingclientid, dispatchlocationid) VALUES (" & buyerID & ", 3, 2, 1, " & sellerID & ", 3) RETURNING salesorderid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())

            ' Only the selling client's 4 counts, not the 14 held in total.
            Assert.Equal(CType(4, Integer?), RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, orderID).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_LookUpInfo.Fields.STOCKQTY))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABrokingLineTakesTheSellingClientsCommissionAsItsCommission()
        Open()
        Try
            Dim buyerID = NewClient(3), sellerID = NewClient(3)
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' A retail price of 15, made the product's retail price next, so the lookup has a
            ' plain price it could use instead.
            Dim priceID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.productprice (productid, clienttypeid, stocktypeid, itemprice) VALUES (" & productID & ", 1, 1, 15) RETURNING productpriceid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            Call New System.Data.SqlClient.SqlCommand("UPDATE dbo.product SET retailproductpriceid = " & priceID & " WHERE productid = " & productID, RENNONOR.DataLayer.DBConnection.Conn).ExecuteNonQuery()
            ' The seller's broking price: 2 and 20, which the expectation below reads as
            ' commission and item price.
            Assert.True(RENNONOR.DataLayer.BrokingClientPrice.Save(2D, 20D, productID, sellerID).Success)
            Dim orderID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, sellingclientid, dispatchlocationid) VALUES (" & buyerID & ", 3, 2, 1, " & sellerID & ", 3) RETURNING salesorderid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())

            Dim lookUp = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, orderID)
            ' BROKINGITEMPRICE takes the seller's 20 and ITEMPRICE the commission 2, not the
            ' retail 15.
            Assert.Equal(New Decimal?() {20D, 2D}, {lookUp.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.BROKINGITEMPRICE), lookUp.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE)})
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABrokingLineEarningItsCommissionHasNoNegativeMargin()
        Open()
        Try
            Dim buyerID = NewClient(3), sellerID = NewClient(3)
            ' Item cost price 8, above the 2 commission the line earns.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid, itemcostprice) VALUES ('SalesTests Wine', true, 1, 1, 8) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            Dim orderID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, sellingclientid, dispatchlocationid) VALUES (" & buyerID & ", 3, 2, 1, " & sellerID & ", 3) RETURNING salesorderid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 3 of the seller's bottles at 20.00, our commission 2.00 each.
            Saved(RENNONOR.DataLayer.SalesOrderLine_Broking.Save(12, 20D, 2D, 3D, Nothing, productID, orderID, Nothing))
            ' Above, 3 of the seller's items at 20 with 2 commission each; totals are recalculated
            ' before the flag is read.
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(orderID).Success)

            ' Set against the item cost of 8, 3 items at a commission of 2 would look like a loss;
            ' the flag must stay False.
            Assert.False(RENNONOR.DataLayer.SalesOrder.Get(orderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNEGATIVEMARGINLINE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AClientsTownAndCountyGoToSagesTownAndCountyLines()
        Open()
        Try
            Dim clientID = NewClient(1)
            ' Country GB, county Somerset, town Bath; the two True flags make it both delivery and
            ' invoice address.
            Saved(RENNONOR.DataLayer.Address.Save("1 Vine Street", Nothing, Nothing, Nothing, "GB", "Somerset", "BA1 1AA", "Bath", clientID, True, True))
            ' Fills the customer export before it is read.
            Assert.True(RENNONOR.DataLayer.Sage_PopulateExportCustomer.Execute().Success)

            Dim customers = RENNONOR.DataLayer.Sage_ExportCustomer.Get()
            Assert.True(customers.Success, customers.ExtendedErrorMessage)
            ' The account reference is "C" and the client ID padded to 7 digits, so client 4321
            ' gives "C0004321"; Single fails if the export holds no row or more than one for it.
            Dim customer = customers.Data.AsEnumerable().Single(Function(row) row.Field(Of String)(Silos.Sage_ExportCustomer.Fields.ACCOUNT_REF) = "C" & clientID.ToString("0000000"))
            ' Town goes to the third address line.
            Assert.Equal("Bath", customer.Field(Of String)(Silos.Sage_ExportCustomer.Fields.ADDRESS_3))
            ' County goes to the fourth.
            Assert.Equal("Somerset", customer.Field(Of String)(Silos.Sage_ExportCustomer.Fields.ADDRESS_4))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ALineForAClientInAnExceptionGroupTakesTheGroupsPrice()
        Open()
        Try
            Dim groupID = Saved(RENNONOR.DataLayer.ClientPriceGroup.Save(Nothing, "Sales test group " & Guid.NewGuid().ToString("N").Substring(0, 8)))
            ' The fourth argument puts the new client in the new price group.
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), groupID, Nothing, 3,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Group price 9.5 for the product.
            Assert.True(RENNONOR.DataLayer.ClientPriceGroupPrice.Save(groupID, Nothing, 9.5D, productID).Success)

            Dim lookUp = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, NewOrder(clientID))

            ' The lookup price comes from the client's group, the only price the product has.
            Assert.Equal(CType(9.5D, Decimal?), lookUp.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ExceptionGroupsFilteredByAClientListTheClientsGroup()
        Open()
        Try
            Dim groupID = Saved(RENNONOR.DataLayer.ClientPriceGroup.Save(Nothing, "Sales test group " & Guid.NewGuid().ToString("N").Substring(0, 8)))
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), groupID, Nothing, 3,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))

            ' The first argument filters groups to those holding the client.
            Dim groups = RENNONOR.DataLayer.ClientPriceGroup.Get(clientID, Nothing)

            Assert.Equal(CType(groupID, Integer?), groups.GetSingleValue(Of Integer?)(Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderGeneratedFromExceptionPricesHasTheLinesOfAHandAddedLine()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' A supplier and an active duty paid quote inserted in one statement; the quote ID
            ' comes back from the final RETURNING.
            Dim quoteID = CInt(New System.Data.SqlClient.SqlCommand("WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('SalesTests Supplier', true, 1) RETURNING supplierid) INSERT INTO dbo.supplierquote (supplierid, stocktypeid, supplierquotename, isactive, currencyid) SELECT supplierid, 1, 'SalesTests Quote', true, 1 FROM s RETURNING supplierquoteid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Supplier price 60 for a case of 6, the only source of a case size here.
            Saved(RENNONOR.DataLayer.SupplierPrice.Save(60D, 6, productID, Nothing, quoteID))
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, productID, Constants.Enums.StockType.DutyPaid, 20D, Nothing).Success)
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Trade, productID, Constants.Enums.StockType.DutyPaid, 15D, Nothing).Success)
            ' Client exception price 14.
            Saved(RENNONOR.DataLayer.ClientPrice.Save(clientID, Nothing, Nothing, 14D, productID, Nothing))

            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder_AddFromClientPrice.Execute(clientID))

            ' With only the order ID, SalesOrderLine.Get reads the generated order's lines; with
            ' one product there is one line.
            Dim line = RENNONOR.DataLayer.SalesOrderLine.Get(salesOrderID)
            ' Case size 6 from the supplier price.
            Assert.Equal(CType(6, Integer?), line.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.BATCHSIZE))
            ' List price is the Trade product price 15 (the client is type 3), not the retail 20
            ' or the client's 14.
            Assert.Equal(CType(15D, Decimal?), line.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMLISTPRICE))
            ' A generated order is no broking order, so it has no selling client.
            Assert.Null(RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SELLINGCLIENTID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AClientsSageRefIsTheAccountTheSageExportSends()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' The same C-plus-7-digit reference the customer export uses.
            Dim account = "C" & clientID.ToString("0000000")

            Assert.Equal(account, RENNONOR.DataLayer.Client.Get(clientID).GetSingleValue(Of String)(Silos.Client.Fields.SAGEREF))
            Assert.Equal(account, RENNONOR.DataLayer.Client_Search.Get(ClientID:=clientID).GetSingleValue(Of String)(Silos.Client_Search.Fields.SAGEREF))
            ' Searching the balance list by that text must find the client.
            Dim balances = RENNONOR.DataLayer.ClientReceipt_BalanceList.Get(DBSearchText:=account)
            ' Single picks this client's row among any others the search matches.
            Assert.Equal(account, balances.Data.AsEnumerable().Single(Function(row) row.Field(Of Integer?)(Silos.ClientReceipt_BalanceList.Fields.CLIENTID) = clientID).Field(Of String)(Silos.ClientReceipt_BalanceList.Fields.SAGEREF))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ALineIsDispatchedFromTheStockLocationOfItsDepotWhereItsStockLies()
        Open()
        Try
            ' Depot whose two stock locations, Main and Bin B, are saved next.
            Dim depotID = Saved(RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, "Test depot " & Guid.NewGuid().ToString("N").Substring(0, 8), 2, Nothing, Nothing, Nothing))
            Dim mainID = Saved(RENNONOR.DataLayer.StockLocation.Save(depotID, Nothing, "Main"))
            Dim binID = Saved(RENNONOR.DataLayer.StockLocation.Save(depotID, Nothing, "Bin B"))
            Dim newWine = Function() CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Two products, so each line's dispatch can be checked against its own stock location.
            Dim productA = newWine(), productB = newWine()
            ' 24 of A in Bin B only, 6 of B in Main; a duty paid order from the depot for 6 of each.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productA, StockLocationID:=binID, StockQty:=24D, StockTypeID:=1).Success)
            ' Above, 24 of A went into Bin B only; here 6 of B go into Main only.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productB, StockLocationID:=mainID, StockQty:=6D, StockTypeID:=1).Success)
            ' The fifth argument is the depot the order is dispatched from.
            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder.Save(NewClient(2), Nothing, Nothing, Nothing, depotID, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' Line A's ID is kept to read its dispatch stock location after dispatch.
            Dim lineA = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 10D, 10D, 6D, Nothing, productA, salesOrderID, Nothing, 6D, Nothing, Nothing, Nothing))
            Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 10D, 10D, 6D, Nothing, productB, salesOrderID, Nothing, 6D, Nothing, Nothing, Nothing))
            Confirm(salesOrderID)

            DispatchAll(salesOrderID)
            ' Process Order took A from Bin B; the dispatch dialog lists the depot's stock locations with the line's chosen; the pick list names it.
            Assert.Equal({CType(binID, Integer?), mainID}, Ids(RENNONOR.DataLayer.StockLocation.Get(depotID).Data, Silos.StockLocation.Fields.STOCKLOCATIONID))
            ' Line A's chosen stock location is Bin B, where its stock lay, not Main.
            Assert.Equal(CType(binID, Integer?), RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, lineA).GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.DEFAULTDISPATCHSTOCKLOCATIONID))
            ' One pick list row per line: B's Main, then A's Bin B.
            Assert.Equal({"Main", "Bin B"}, RENNONOR.DataLayer.SalesOrderLine_PickList.Get(salesOrderID).Data.AsEnumerable().Select(Function(row) row.Field(Of String)(Silos.SalesOrderLine_PickList.Fields.DEFAULTDISPATCHSTOCKLOCATIONNAME)))
            ' 24 - 6 = 18 of A left in Bin B.
            Assert.Equal(18D, CDec(New System.Data.SqlClient.SqlCommand("SELECT dbo.fn_stock_qty(" & productA & ", " & binID & ")", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar()))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheExceptionPricesOfAClientInAnExceptionGroupHoldTheGroupsPrice()
        Open()
        Try
            Dim groupID = Saved(RENNONOR.DataLayer.ClientPriceGroup.Save(Nothing, "Sales test group " & Guid.NewGuid().ToString("N").Substring(0, 8)))
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), groupID, Nothing, 3,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Group price 9.5 for the product, with no exception price of the client's own.
            Assert.True(RENNONOR.DataLayer.ClientPriceGroupPrice.Save(groupID, Nothing, 9.5D, productID).Success)

            ' What the duty paid line editor reads before it offers to create an exception price.
            Dim prices = RENNONOR.DataLayer.ClientPrice_List.Get(Nothing, Nothing, clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, productID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' What the duty paid line editor reads: a row of group price type, not an empty list.
            Assert.Equal(CType(Constants.Enums.ClientPriceType.GroupPrice, Integer?), prices.GetSingleValue(Of Integer?)(Silos.ClientPrice_List.Fields.CLIENTPRICETYPEID))
            ' Carrying the group's 9.5.
            Assert.Equal(CType(9.5D, Decimal?), prices.GetSingleValue(Of Decimal?)(Silos.ClientPrice_List.Fields.ITEMPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheAgencyDepotIsNoPickupOrDeliveryDepot()
        Open()
        Try
            ' Add Sales Order's Pickup Depot for a duty paid order, and a duty paid Purchase Order's Delivery depot.
            Assert.DoesNotContain(4, Ids(RENNONOR.DataLayer.Location_ByStockType.Get(False, 1, True, True).Data, Silos.Location_ByStockType.Fields.LOCATIONID))
            ' Location 4 must be absent from the duty paid (stock type 1) depot lists, whichever
            ' way the last flag is set.
            Assert.DoesNotContain(4, Ids(RENNONOR.DataLayer.Location_ByStockType.Get(False, 1, True, False).Data, Silos.Location_ByStockType.Fields.LOCATIONID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ARefundCountsAgainstTheReceiptsInTheReceiptsListAndTheUnallocatedReceipts()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' A receipt of 50 on account, payment method 4, no order.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(clientID, Nothing, False, Nothing, 4, 50D, Nothing, Nothing, Nothing, Nothing))
            ' A refund of 20 with the same method, also unallocated.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(clientID, Nothing, True, Nothing, 4, 20D, Nothing, Nothing, Nothing, Nothing))

            ' 50 paid on account, 20 of it refunded: Client Receipts/Refunds totals 30, and 30 is left to allocate.
            Assert.Equal(30D, RENNONOR.DataLayer.ClientReceipt.Get(ClientID:=clientID).Data.AsEnumerable().Sum(Function(row) row.Field(Of Decimal)(Silos.ClientReceipt.Fields.RECEIPTAMT)))
            ' Above, the receipts list sums 50 - 20 = 30, so the refund's amount is negative
            ' there; the unallocated balance gives the same 30.
            Assert.Equal(30D, RENNONOR.DataLayer.ClientReceipt_Balance.Get(clientID).GetSingleValue(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.UNALLOCATEDRECEIPTAMT).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub CancellingAnOpenOrderThatWasPaidForFreesItsReceiptToAllocateOrRefund()
        Open()
        Try
            Dim clientID = NewClient(2)
            Dim salesOrderID = NewOrder(clientID)
            ' The voucher's 20 is the order total the receipt below pays.
            AddGiftVoucher(salesOrderID)
            ' Paid before it is confirmed, as a web order is: the receipt is allocated to the open order.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(Nothing, Nothing, False, Nothing, 2, Nothing, Nothing, salesOrderID, Nothing, Nothing))

            ' Cancel Order warns that cancelling de-allocates the order's receipts.
            Assert.True(RENNONOR.DataLayer.SalesOrder_Cancel.Execute(salesOrderID).Success)
            ' No amount was passed to the receipt; after the cancel the 20 of the voucher order is
            ' unallocated, so the receipt carried the order's total and is now free to allocate or
            ' refund.
            Assert.Equal(20D, RENNONOR.DataLayer.ClientReceipt_Balance.Get(clientID).GetSingleValue(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.UNALLOCATEDRECEIPTAMT).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABondedSaleDispatchedFromOneBondIsHeldForTheClientAtItsDeliveryDepot()
        Open()
        Try
            ' Location type 3 is passed for both new locations; each gets a Main stock location.
            Dim newBond = Function() Saved(RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, "Test bond " & Guid.NewGuid().ToString("N").Substring(0, 8), 3, Nothing, Nothing, Nothing))
            Dim pickupID = newBond(), deliveryID = newBond()
            Dim pickupMainID = Saved(RENNONOR.DataLayer.StockLocation.Save(pickupID, Nothing, "Main"))
            Dim deliveryMainID = Saved(RENNONOR.DataLayer.StockLocation.Save(deliveryID, Nothing, "Main"))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 24 units of stock type 3 at the pickup bond.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productID, StockLocationID:=pickupMainID, StockQty:=24D, StockTypeID:=3).Success)
            ' A bonded order picked up at one bond and delivered to the other: 12 sold in bond.
            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder.Save(NewClient(3), Nothing, Nothing, deliveryID, pickupID, Nothing, Nothing, Nothing, Nothing, Nothing, 3, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' Above, the order has the delivery bond in the fourth place and the pickup bond in
            ' the fifth; here a bonded line of case size 12, 12 items at 8.00.
            Saved(RENNONOR.DataLayer.SalesOrderLine_Bonded.Save(12, Nothing, Nothing, 8D, 8D, 12D, Nothing, productID, Nothing, salesOrderID, Nothing, 12D, Nothing))
            Confirm(salesOrderID)

            DispatchAll(salesOrderID)
            ' Stock at a location under stock type 5, which this test reads as the client's stock.
            Dim clientStock = Function(stockLocationID As Integer) CDec(New System.Data.SqlClient.SqlCommand("SELECT dbo.fn_stock_qty(" & productID & ", " & stockLocationID & ", 5)", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' None held for the client at the pickup bond, all 12 at the delivery bond.
            Assert.Equal({0D, 12D}, {clientStock(pickupMainID), clientStock(deliveryMainID)})
            ' 24 - 12 = 12 units of stock type 3 left at the pickup bond.
            Assert.Equal(12D, CDec(New System.Data.SqlClient.SqlCommand("SELECT dbo.fn_stock_qty(" & productID & ", " & pickupMainID & ", 3)", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar()))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AProcessedReturnIsDispatchedAndLeavesTheSalesDispatchList()
        Open()
        Try
            Dim depotID = Saved(RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, "Test depot " & Guid.NewGuid().ToString("N").Substring(0, 8), 2, Nothing, Nothing, Nothing))
            Dim mainID = Saved(RENNONOR.DataLayer.StockLocation.Save(depotID, Nothing, "Main"))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 6 units at the depot's Main.
            Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productID, StockLocationID:=mainID, StockQty:=6D, StockTypeID:=1).Success)
            Dim clientID = NewClient(2)
            Dim saleID = Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, depotID, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            Dim lineID = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 10D, 10D, 6D, Nothing, productID, saleID, Nothing, 6D, Nothing, Nothing, Nothing))
            Confirm(saleID)
            ' All 6 dispatched, leaving 0 in Main.
            DispatchAll(saleID)
            ' A return of 2, processed as Process Order does: confirm, return the stock, recalculate.
            Dim returnID = Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, depotID, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' A credit for 2 of the dispatched line at 10: 20 inc VAT, 16.67 + 3.33.
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(10D, 2D, 16.67D, 20D, 3.33D, 2, Nothing, Nothing, productID, Nothing, Nothing, returnID, lineID))
            Confirm(returnID)
            ' The steps in Process Order's order: confirm, return the stock, then recalculate.
            Assert.True(RENNONOR.DataLayer.Movement_SaleStockReturn.Execute(returnID).Success)
            Assert.True(RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(returnID).Success)

            ' 0 + 2 returned = 2 back in Main.
            Assert.Equal(2D, CDec(New System.Data.SqlClient.SqlCommand("SELECT dbo.fn_stock_qty(" & productID & ", " & mainID & ")", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar()))
            ' Status ID 6 is what the processed return must reach.
            Assert.Equal(CType(6, Integer?), RENNONOR.DataLayer.SalesOrder.Get(returnID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORDERSTATUSID))
            Dim dispatch = RENNONOR.DataLayer.SalesOrder_DispatchList.Get(ClientID:=clientID, IsDispatchCheckout:=True)
            ' The checkout dispatch list for the client must not hold the processed return.
            Assert.DoesNotContain(CType(returnID, Integer?), Ids(dispatch.Data, Silos.SalesOrder_DispatchList.Fields.SALESORDERID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderGeneratedForAClientTakesTheClientsDiscountAsItsDefaultDiscount()
        Open()
        Try
            ' Client Details keeps Discount (%) as a fraction (0.1 for 10 %); the order's Default Disc Percent is a percent (10).
            Dim clientID = Saved(RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "Sales test " & Guid.NewGuid().ToString("N").Substring(0, 8), Nothing, Nothing, 3,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.1D, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing))
            ' Same bare product insert as elsewhere.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Trade price 20, the price the client's discount applies to.
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Trade, productID, Constants.Enums.StockType.DutyPaid, 20D, Nothing).Success)

            Dim salesOrderID = Saved(RENNONOR.DataLayer.SalesOrder_AddFromClientPrice.Execute(clientID))

            ' The Sales Line editor offers the product at the client's 10 % off.
            Dim info = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, salesOrderID)
            ' 20 x (1 - 0.1) = 18.
            Assert.Equal(CType(18D, Decimal?), info.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ACreditNoteIsNotFullyPaidUntilItsRefundIsTaken()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim voucherLineID = AddGiftVoucher(NewOrder(clientID))
            Dim creditNoteID = NewOrder(clientID)
            ' A credit of 20 for the voucher line, on the credit note order.
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(20D, 1D, 16.67D, 20D, 3.33D, 5, Nothing, Nothing, Nothing, Nothing, Nothing, creditNoteID, voucherLineID))
            Confirm(creditNoteID)

            ' Process Order offers Payment In Full (the refund) only while the order is not fully paid.
            Assert.False(RENNONOR.DataLayer.SalesOrder_Editor.Get(creditNoteID).GetSingleValue(Of Boolean)(Silos.SalesOrder_Editor.Fields.ISFULLYPAID))
            ' Above, a confirmed credit note is not yet fully paid; here a refund (True) with no
            ' amount, allocated to the credit note, after which it must count as fully paid.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(Nothing, Nothing, True, Nothing, 2, Nothing, Nothing, creditNoteID, Nothing, Nothing))
            Assert.True(RENNONOR.DataLayer.SalesOrder_Editor.Get(creditNoteID).GetSingleValue(Of Boolean)(Silos.SalesOrder_Editor.Fields.ISFULLYPAID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ARefundMatchedWithACreditNoteCountsAgainstTheReceiptsInTheAllocations()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim voucherLineID = AddGiftVoucher(NewOrder(clientID))
            Dim creditNoteID = NewOrder(clientID)
            Saved(RENNONOR.DataLayer.SalesOrderCreditLine.Save(20D, 1D, 16.67D, 20D, 3.33D, 5, Nothing, Nothing, Nothing, Nothing, Nothing, creditNoteID, voucherLineID))
            Confirm(creditNoteID)
            ' The refund allocated to the credit note, as in the previous test.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(Nothing, Nothing, True, Nothing, 2, Nothing, Nothing, creditNoteID, Nothing, Nothing))

            ' Client Receipt Allocations and the order's receipts give the refund as Client Receipts/Refunds does: -20.
            Dim allocations = RENNONOR.DataLayer.ClientReceiptReconciliation.Get(SalesOrderID:=creditNoteID)
            ' -20: the refund of the 20 credit, shown as a negative receipt.
            Assert.Equal(CType(-20D, Decimal?), allocations.GetSingleValue(Of Decimal?)(Silos.ClientReceiptReconciliation.Fields.RECEIPTAMT))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheClientsAddressListShowsTheAddressesThirdLine()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' The third argument is the address's third line, "Unit 3"; the expected full address
            ' below joins line one, the third line, town and postcode, leaving out the empty
            ' places.
            Saved(RENNONOR.DataLayer.Address.Save("2 Invoice Road", Nothing, "Unit 3", Nothing, Nothing, Nothing, "YO1 1AA", "York", clientID, True, True))

            ' Client Details' Addresses tab lists each address in full, as the statements and pick lists print it.
            Assert.Equal("2 Invoice Road, Unit 3, York, YO1 1AA", RENNONOR.DataLayer.Address_List.Get(clientID).GetSingleValue(Of String)(Silos.Address_List.Fields.FULLADDRESS))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ClientReceiptsNameTheOrderAndVoucherByTheNumbersTheyCarry()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            Dim voucherNo = AddGiftVoucher(salesOrderID)
            Confirm(salesOrderID)
            ' A receipt paying the order, with no amount and allocated by order ID.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(Nothing, Nothing, False, Nothing, 2, Nothing, Nothing, salesOrderID, Nothing, Nothing))
            ' A receipt of 5 with payment method 5, naming the voucher in the ninth place.
            Saved(RENNONOR.DataLayer.ClientReceipt.Save(clientID, Nothing, False, Nothing, 5, 5D, Nothing, Nothing, voucherNo, Nothing))

            ' Related Sales Order No as the invoice prints it (SOn), Voucher No as the voucher picker gives it (GVn).
            Dim receipts = RENNONOR.DataLayer.ClientReceipt.Get(ClientID:=clientID).Data.AsEnumerable()
            ' Each receipt is picked by the ID it carries; the texts are "SO" plus the order ID
            ' and "GV" plus the voucher number, so 812 would give SO812 and GV812.
            Assert.Equal({"SO" & salesOrderID, "GV" & voucherNo}, {receipts.Single(Function(row) row.Field(Of Integer?)(Silos.ClientReceipt.Fields.SALESORDERID).HasValue).Field(Of String)(Silos.ClientReceipt.Fields.SALESORDERNOTEXT),
                receipts.Single(Function(row) row.Field(Of Integer?)(Silos.ClientReceipt.Fields.VOUCHERNO).HasValue).Field(Of String)(Silos.ClientReceipt.Fields.VOUCHERNOTEXT)})
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AShortItemIsFoundByItsOrdersScheduledDispatchDate()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            ' Ten days ahead, so only the scheduled date set next can match.
            Dim dispatchDate = Date.Today.AddDays(10)
            ' The sixth argument is the scheduled dispatch date.
            Saved(RENNONOR.DataLayer.SalesOrder_Delivery.Save(Nothing, Nothing, Nothing, Nothing, salesOrderID, dispatchDate, Nothing, Nothing, Nothing, Nothing, Nothing))
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' 6 asked for, 4 on the order: 2 short.
            Dim lineID = Saved(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, 10D, 10D, 4D, Nothing, productID, salesOrderID, Nothing, 6D, Nothing, Nothing, Nothing))

            ' Short Items filtered on its Dispatch Date From/To shows the line with its Actual/Scheduled Dispatch Date.
            Dim shortItems = RENNONOR.DataLayer.SalesOrderLine_ShortQty.Get(ClientID:=clientID, DispatchDateFrom:=dispatchDate, DispatchDateTo:=dispatchDate)
            ' Above, 6 asked for and 4 on the order leave 2 short; a From and To on the same day
            ' match that day, and the line must be the only one found.
            Assert.Equal({CType(lineID, Integer?)}, Ids(shortItems.Data, Silos.SalesOrderLine_ShortQty.Fields.SALESORDERLINEID))
            ' The composite dispatch date is the scheduled one the order was given.
            Assert.Equal(CType(dispatchDate, Date?), shortItems.GetSingleValue(Of Date?)(Silos.SalesOrderLine_ShortQty.Fields.COMPOSITEDISPATCHDATE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ConfirmingOrReOpeningAnOrderBringsTheClientsBalanceUpToDate()
        Open()
        Try
            Dim clientID = NewClient(3)
            Dim salesOrderID = NewOrder(clientID)
            AddGiftVoucher(salesOrderID)

            ' Sales Order Details' Confirm: the confirmation, then the line and order totals.
            Confirm(salesOrderID)
            ' Above, the confirmation; line totals come before order totals, in the order the
            ' comment gives.
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(salesOrderID).Success)
            ' The order totals, after which the balance is read.
            Assert.True(RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID).Success)

            ' The single 20 voucher order makes a balance of 20.
            Assert.Equal(CType(20D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CLIENTBALANCE))

            ' Re-Open takes the order out of the balance again.
            Assert.True(RENNONOR.DataLayer.SalesOrder_ReOpen.Execute(salesOrderID).Success)
            ' Re-opening takes it back to 0.
            Assert.Equal(CType(0D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CLIENTBALANCE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AClientsLastSaleDepotInClientBalancesLeavesOutWebOrders()
        Open()
        Try
            Dim clientID = NewClient(3)
            ' A sale at Edin, then a web order (taken at the web sale depot, Unit).
            Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
            ' Above, a sale at location 2; here the twelfth and thirteenth arguments mark a web
            ' order at 3, and adding the client ID to 990000 keeps those values distinct per
            ' client.
            Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 3, Nothing, Nothing, 1, 990000 + clientID, 990000 + clientID, Nothing, Nothing, Nothing, Nothing))

            Dim balances = RENNONOR.DataLayer.ClientReceipt_BalanceList.Get(DBSearchText:="C" & clientID.ToString("0000000"))
            ' The last sale location is 2 even though the web order at 3 was saved later.
            Assert.Equal(CType(2, Integer?), balances.Data.AsEnumerable().Single(Function(row) row.Field(Of Integer?)(Silos.ClientReceipt_BalanceList.Fields.CLIENTID) = clientID).Field(Of Integer?)(Silos.ClientReceipt_BalanceList.Fields.LASTSALELOCATIONID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ACorporateClientsLineTakesTheTradePrice()
        Open()
        Try
            ' Corporate is a kind of Trade (its parent client type); Product Details keeps Retail and Trade prices only.
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Retail 20 now, Trade 15 next.
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, productID, Constants.Enums.StockType.DutyPaid, 20D, Nothing).Success)
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Trade, productID, Constants.Enums.StockType.DutyPaid, 15D, Nothing).Success)

            ' Client type 4 is the type the comment calls Corporate.
            Dim lookUp = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, NewOrder(NewClient(4)))

            ' A Corporate client's list price is the Trade 15, not the Retail 20.
            Assert.Equal(CType(15D, Decimal?), lookUp.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMLISTPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABondedLineTakesTheBondedPriceNotTheClientsDutyPaidExceptionPrice()
        Open()
        Try
            Dim productID = CInt(New System.Data.SqlClient.SqlCommand("INSERT INTO dbo.product (productname, isactive, producttypeid, vattypeid) VALUES ('SalesTests Wine', true, 1, 1) RETURNING productid", RENNONOR.DataLayer.DBConnection.Conn).ExecuteScalar())
            ' Retail bonded price 10.
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, productID, Constants.Enums.StockType.Bonded, 10D, Nothing).Success)
            Dim clientID = NewClient(3)
            ' An exception price is a duty paid price inc VAT (Exception Prices; the Duty Paid line editor writes it).
            Saved(RENNONOR.DataLayer.ClientPrice.Save(clientID, Nothing, Nothing, 13.2D, productID, Nothing))
            ' Above, the duty paid exception price 13.2; here a bonded order for the client.
            Dim bondedOrderID = Saved(RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Constants.Enums.StockType.Bonded, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))

            Dim lookUp = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, bondedOrderID)

            ' The bonded lookup ignores the duty paid exception price.
            Assert.Equal(CType(10D, Decimal?), lookUp.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE))
            ' A duty paid order (NewOrder) for the same client still gets the exception 13.2.
            Assert.Equal(CType(13.2D, Decimal?), RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(productID, NewOrder(clientID)).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AShopOrderImportedOnRetryNoLongerCountsOnTheWooCommerceImportMenu()
        Open()
        ' Negating Random.Next(1, Integer.MaxValue) gives a value from -(Integer.MaxValue - 1) to
        ' -1, so it cannot overflow. It is set before Try so that Finally can delete the log rows
        ' by it.
        Dim shopOrderID = -New Random().Next(1, Integer.MaxValue)
        Try
            ' The retry count from the log's single count row.
            Dim count = Function() RENNONOR.DataLayer.WooCommerceImport_LogCount.Get().Data.Rows(0).Field(Of Integer?)(Silos.WooCommerceImport_LogCount.Fields.RETRYCOUNT)
            ' The count before this test's rows exist, compared at the end.
            Dim before = count()
            ' The first attempt fails after the client; the retry imports the whole order.
            Dim failed = RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, True, False, False, False, Nothing, shopOrderID, shopOrderID, Now, Nothing)
            ' Above, the first attempt's log row; here its ID from ReturnValue gets the failure
            ' text.
            Assert.True(RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, "SalesTests failed", False, False, False, False, False, CInt(failed.ReturnValue)).Success)
            ' The retry opens a second log row for the same shop order.
            Dim retried = RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, False, False, False, Nothing, shopOrderID, shopOrderID, Now, Nothing)
            ' Which is completed with all five flags True.
            Assert.True(RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, True, True, True, True, True, CInt(retried.ReturnValue)).Success)

            ' Unchanged, so the failed first attempt no longer counts once the order came in on
            ' retry.
            Assert.Equal(before, count())
        Finally
            ' Removes both log rows this test wrote, found by the shop order ID.
            Using command As New SqlClient.SqlCommand("DELETE FROM dbo.woocommerceimport_log WHERE salesorderwoocommerceid = " & shopOrderID, RENNONOR.DataLayer.DBConnection.Conn)
                command.ExecuteNonQuery()
            End Using
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
