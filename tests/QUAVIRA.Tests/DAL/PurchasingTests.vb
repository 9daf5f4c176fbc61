Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Purchasing and depots through the program's DAL, the SQL Server stand-in and the database (both started
''' by ./start --services), as the seeded administrator. Each test adds its own supplier, product and orders.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class PurchasingTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own connection
    ''' here. The shared RENNONOR.DataLayer is replaced every time, and the Collection attribute
    ''' keeps these tests from running in parallel on it. If the connection fails, the assert
    ''' message carries the connection's error text, so a test run shows why it could not connect
    ''' rather than a bare False.
    ''' </summary>
    Public Sub New()
        ' Every DAL call in the tests, and AddRows' raw SQL, goes through this one object. It must
        ' be assigned before OpenConn and before anything reads DBConnection.Conn.
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
    End Sub

    ''' <summary>
    ''' Runs after each test. It closes the connection that the constructor opened for that test.
    ''' Rows the test added are not removed, which is why each test creates its own supplier,
    ''' product, orders and clients instead of reusing fixed rows.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RENNONOR.DataLayer.CloseConn()
    End Sub

    ''' <summary>Runs one SQL batch that adds test rows and returns its single row.</summary>
    Private Shared Function AddRows(sql As String) As DataRow
        ' The table is filled from whatever the batch's last result set returns. Both RETURNING
        ' clauses and plain SELECTs work, as long as the batch yields a row.
        Dim table As New DataTable
        ' The adapter runs the command on the connection the constructor opened. The Using block
        ' disposes the adapter once the table has been filled.
        Using adapter As New SqlDataAdapter(New SqlCommand(sql, RENNONOR.DataLayer.DBConnection.Conn))
            adapter.Fill(table)
        End Using
        ' Only the first row is returned. A batch that returns no rows throws here rather than
        ' returning Nothing. Callers that need more than one row reach the others through the
        ' returned row's Table.Rows, as the duty-only sales test does.
        Return table.Rows(0)
    End Function

    ''' <summary>A supplier with a bonded quote, an active wine, and an order in the given status (delivery to depot 3) of 12 of it.</summary>
    Private Shared Function AddSupplierAndOrder(orderStatusID As Integer) As DataRow
        ' Each CTE feeds the next through its RETURNING columns: s gives the supplier to q and o,
        ' and o and p give the order line its order, supplier and product. Every CTE inserts one
        ' row, so the final cross join of q, p and o yields one row. The quote's stock type is 3,
        ' while the order and its line are stock type 1, delivered to depot 3. The line is 12
        ' items in batches of 6 at 60.00 a batch: 2 batches, 120.00 in all, 10.00 a bottle. Later
        ' tests rely on those figures.
        Return AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " q AS (INSERT INTO dbo.supplierquote (supplierid, stocktypeid, supplierquotename, isactive, currencyid) SELECT supplierid, 3, 'PurchasingTests Quote', true, 1 FROM s RETURNING supplierquoteid, supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 3, 1, 1, " & orderStatusID & " FROM s RETURNING purchaseorderid, supplierid)," &
            " l AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice) SELECT o.purchaseorderid, o.supplierid, p.productid, 1, 12, 6, 60 FROM o, p RETURNING purchaseorderid)" &
            " SELECT q.supplierquoteid, q.supplierid, p.productid, o.purchaseorderid FROM q, p, o")
    End Function

    ''' <summary>
    ''' The price is saved with only the quote given, not the supplier. It must take the quote's
    ''' supplier and the quote's stock type 3 from it, and the product list filtered by that
    ''' supplier must then flag the product as having a supplier price.
    ''' </summary>
    <Fact>
    Public Sub ASupplierPriceKeepsItsSupplierAndOffersTheProductForAPurchaseOrderLine()
        ' An order of status 1 is enough here. This test only needs the supplier, the quote and
        ' the product that AddSupplierAndOrder creates alongside it.
        Dim rows = AddSupplierAndOrder(1)
        Dim supplierID = rows.Field(Of Integer)("supplierid"), productID = rows.Field(Of Integer)("productid")

        ' The arguments are 150.00 for a batch of 6, the product, no existing price ID (so a new
        ' price is added), and the quote. ReturnValue then holds the new price's ID, which Get
        ' reads back below.
        Dim saved = RENNONOR.DataLayer.SupplierPrice.Save(150D, 6, productID, Nothing, rows.Field(Of Integer)("supplierquoteid"))
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Dim price = RENNONOR.DataLayer.SupplierPrice.Get(saved.ReturnValue).Data.Rows(0)
        Assert.Equal(supplierID, price.Field(Of Integer?)(Silos.SupplierPrice.Fields.SUPPLIERID))
        Assert.Equal(3, price.Field(Of Integer?)(Silos.SupplierPrice.Fields.STOCKTYPEID))
        ' The two True arguments and the supplier ID narrow the simple product list to what that
        ' supplier offers. The Contains predicate needs both the product ID and HASSUPPLIERPRICE
        ' to match, so listing the product without its price flag fails the test.
        Dim offered = RENNONOR.DataLayer.Product_SimpleList.Get(True, True, Nothing, supplierID).Data
        Assert.Contains(offered.AsEnumerable, Function(r) r.Field(Of Integer?)(Silos.Product_SimpleList.Fields.PRODUCTID) = productID AndAlso r.Field(Of Boolean)(Silos.Product_SimpleList.Fields.HASSUPPLIERPRICE))
    End Sub

    ''' <summary>
    ''' Stock type -1 stands for Bonded In Bond Delivery only on the way in. The saved order must
    ''' store stock type 3 with its in-bond delivery flag set.
    ''' </summary>
    <Fact>
    Public Sub AnOrderAddedAsBondedInBondDeliveryIsABondedOrderDeliveredInBondToABond()
        ' Add Purchase offers Bonded In Bond Delivery (-1) among its stock types, and its depots for it
        Dim depots = RENNONOR.DataLayer.Location_ByStockType.Get(False, -1, True, False).Data.AsEnumerable.Select(Function(r) r.Field(Of Integer)(Silos.Location_ByStockType.Fields.LOCATIONID))
        ' The depot list for stock type -1 must offer depot 127 and must not offer depot 3, the
        ' depot AddSupplierAndOrder delivers to. Depot 127 is then the delivery depot given to the
        ' order below.
        Assert.Contains(127, depots)
        Assert.DoesNotContain(3, depots)
        ' Nothing as the first argument adds a new order rather than editing one. Stock type -1 is
        ' passed near the end, and the supplier comes from a freshly added supplier and order.
        Dim saved = RENNONOR.DataLayer.PurchaseOrder.Save(Nothing, 1, 127, 1D, False, Nothing, Nothing, Date.Today, -1, AddSupplierAndOrder(1).Field(Of Integer)("supplierid"), Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Dim order = RENNONOR.DataLayer.PurchaseOrder.Get(saved.ReturnValue).Data.Rows(0)
        ' The two values are joined into one string so that one assert checks both. The Boolean
        ' becomes "True" when concatenated, so a stored stock type of 3 with the flag set reads "3
        ' True".
        Assert.Equal("3 True", order.Field(Of Integer?)(Silos.PurchaseOrder.Fields.STOCKTYPEID) & " " & order.Field(Of Boolean)(Silos.PurchaseOrder.Fields.INBONDDELIVERY))
    End Sub

    ''' <summary>
    ''' The stock target for depot 3 is a minimum of 12 and a maximum of 24. None of our own stock
    ''' is there, so the generated order must buy up to the maximum: 24 bottles in batches of 6 is a
    ''' batch quantity of 4. The client's 20 bottles of broking stock must not count toward the
    ''' target.
    ''' </summary>
    <Fact>
    Public Sub AGeneratedOrderBuysUpToTheTargetWhenOnlyAClientsBrokingStockIsAtTheDepot()
        ' Target 12 to 24 at depot 3, where none of our stock is but 20 of a client's broking stock
        Dim rows = AddSupplierAndOrder(1)
        ' The supplier price inserted below uses this quote and product with a batch of 6 at 60.
        ' The generator needs that price to size its lines in batches.
        Dim productID = rows.Field(Of Integer)("productid"), quoteID = rows.Field(Of Integer)("supplierquoteid")
        ' One batch makes three inserts: the supplier price on the quote at stock type 3, the
        ' 12-to-24 target at depot 3, and 20 bottles of client 1's stock of type 2 in depot 3's
        ' stock location. Only the last statement has a RETURNING clause, so only it gives AddRows
        ' the row it needs.
        AddRows("INSERT INTO dbo.supplierprice (supplierid, supplierquoteid, productid, stocktypeid, batchsize, batchprice) VALUES (" & rows.Field(Of Integer)("supplierid") & ", " & quoteID & ", " & productID & ", 3, 6, 60);" &
            " INSERT INTO dbo.stocktarget (productid, locationid, minqty, maxqty) VALUES (" & productID & ", 3, 12, 24);" &
            " INSERT INTO dbo.currentstock (clientid, productid, stocklocationid, stocktypeid, stockqty) SELECT 1, " & productID & ", dbo.fn_location_stocklocationid(3), 2, 20 RETURNING currentstockid")
        ' The generator works on depot 3 and the quote. ReturnValue is the ID of the order it
        ' creates, which is converted with CInt below because the lines are listed by that ID.
        Dim generated = RENNONOR.DataLayer.PurchaseOrder_Generate.Execute(3, Nothing, Nothing, Date.Today, quoteID)
        Assert.True(generated.Success, generated.ExtendedErrorMessage)

        Dim lines = RENNONOR.DataLayer.PurchaseOrderLine_List.Get(CInt(generated.ReturnValue)).Data.AsEnumerable.Select(Function(r) r.Field(Of String)(Silos.PurchaseOrderLine_List.Fields.PRODUCTFULLNAME) & " " & r.Field(Of Decimal)(Silos.PurchaseOrderLine_List.Fields.BATCHQTY))
        ' Exactly one line is expected, for the test's wine, with a batch quantity of 4. If the
        ' client's 20 bottles counted as stock at the depot, the quantity bought would differ and
        ' this would fail.
        Assert.Equal({"PurchasingTests Wine 4"}, lines)
    End Sub

    ''' <summary>An open order with a Delivery Order Line of 20.00 delivery and 6.00 reds, its totals recalculated; returns the order and the line.</summary>
    Private Shared Function AddOpenOrderWithDeliveryOrderLine() As (OrderID As Integer, LineID As Integer)
        ' Status 1 gives an open order, which is what the delivery-order-line tests below need.
        Dim orderID = AddSupplierAndOrder(1).Field(Of Integer)("purchaseorderid")
        ' Adds a delivery order line to the order: 20.00 of delivery and 6.00 of reds, per the
        ' summary above. Its ReturnValue is the new line's ID, which the helper hands back.
        Dim saved = RENNONOR.DataLayer.DeliveryOrderLine.Save(Nothing, Nothing, "PurchasingTests Supplier", "Unit", Nothing, Nothing, 20D, 2, Nothing, Nothing, orderID, 6D, Nothing, Nothing, Date.Today)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        ' The line totals are recalculated before the order totals, because the order totals are
        ' built from its lines. Without both steps the order would not yet carry the new line's
        ' 20.00 and 6.00, and the delete test could not show those amounts being removed.
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(orderID, Nothing).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID, Nothing).Success)
        Return (orderID, CInt(saved.ReturnValue))
    End Function

    ''' <summary>
    ''' A delivery order line on an open order (status 1) must not be flagged as pending, since the
    ''' editor locks everything for pending lines.
    ''' </summary>
    <Fact>
    Public Sub ADeliveryOrderLineOfAnOpenOrderIsNotPending()
        ' Its editor locks every field, Save and Delete for a line of a pending order
        Dim line = RENNONOR.DataLayer.DeliveryOrderLine.Get(AddOpenOrderWithDeliveryOrderLine().LineID).Data.Rows(0)
        Assert.False(line.Field(Of Boolean)(Silos.DeliveryOrderLine.Fields.ISPENDING))
    End Sub

    ''' <summary>
    ''' Before the delete, the order holds its 120.00 of goods plus the line's 20.00 of delivery and
    ''' 6.00 of reds. After the delete the delivery and reds amounts must fall to 0 and the total to
    ''' the goods alone: 2 batches at 60.00, 120.00.
    ''' </summary>
    <Fact>
    Public Sub ADeletedDeliveryOrderLineNoLongerCountsInTheOrdersDeliveryAndTotal()
        ' The helper returns both the order ID and the line ID, as a named tuple, so the test can
        ' delete the line and then read the order's totals.
        Dim order = AddOpenOrderWithDeliveryOrderLine()
        Dim deleted = RENNONOR.DataLayer.DeliveryOrderLine.Delete(order.LineID)
        Assert.True(deleted.Success, deleted.ExtendedErrorMessage)

        ' The totals are read straight from the order table with raw SQL rather than through a DAL
        ' Get, so the test checks the stored columns themselves.
        Dim totals = AddRows("SELECT deliveryexcvat, redsexcvat, totalexcvat FROM dbo.purchaseorder WHERE purchaseorderid = " & order.OrderID)
        Assert.Equal({0D, 0D, 120D}, {totals.Field(Of Decimal)("deliveryexcvat"), totals.Field(Of Decimal)("redsexcvat"), totals.Field(Of Decimal)("totalexcvat")})
    End Sub

    ''' <summary>
    ''' An order of status 11 is pending, and its line must read as pending so that the line editor
    ''' locks its quantities and prices.
    ''' </summary>
    <Fact>
    Public Sub APurchaseOrderLineIsPendingWithItsPendingOrder()
        ' The line editor locks quantities and prices of a line while its order is pending
        Dim orderID = AddSupplierAndOrder(11).Field(Of Integer)("purchaseorderid")
        ' AddSupplierAndOrder gives one line per order, so the single row AddRows returns is that
        ' line.
        Dim lineID = AddRows("SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & orderID).Field(Of Integer)("purchaseorderlineid")
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine.Get(lineID).GetSingleValue(Of Boolean)(Silos.PurchaseOrderLine.Fields.ISPENDING, True))
    End Sub

    ''' <summary>
    ''' Each depot ID in the list must return exactly one location row. The sale depot configured
    ''' for WooCommerce must be set and must also resolve to exactly one location.
    ''' </summary>
    <Fact>
    Public Sub TheDepotsTheCodeNamesAreSeededAndTheWooCommerceSaleDepotIsOne()
        For Each locationID In {1, 2, 3, 127}
            ' The depot ID goes into the assert message so that a failure names the missing depot.
            Assert.True(RENNONOR.DataLayer.Location.Get(False, False, locationID, False).IsSingleRow, "depot " & locationID)
        Next
        Dim saleLocationID = RENNONOR.DataLayer.Config.Get().Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCESALELOCATIONID)
        ' HasValue is checked first, and AndAlso short-circuits, so a missing configuration fails
        ' the assert without calling Location.Get with Nothing as the ID.
        Assert.True(saleLocationID.HasValue AndAlso RENNONOR.DataLayer.Location.Get(False, False, saleLocationID, False).IsSingleRow)
    End Sub

    ''' <summary>
    ''' Calling Get with no arguments must return exactly one row. That row must be flagged as the
    ''' head office and must have a remote server ID.
    ''' </summary>
    <Fact>
    Public Sub ALocationGetWithoutAnIdGivesTheOneHeadOffice()
        Dim noID = RENNONOR.DataLayer.Location.Get()
        Assert.True(noID.IsSingleRow, noID.ExtendedErrorMessage)
        Assert.True(noID.Data.Rows(0).Field(Of Boolean)(Silos.Location.Fields.ISHEADOFFICE))
        Assert.True(noID.Data.Rows(0).Field(Of Integer?)(Silos.Location.Fields.REMOTESERVERID).HasValue)
    End Sub

    ''' <summary>
    ''' Status 4 is a confirmed order and must be listed for check-in at depot 3, while an order of
    ''' status 8 must not be. After the whole confirmed order is checked in, it must drop off the
    ''' list.
    ''' </summary>
    <Fact>
    Public Sub DeliveryCheckInListsWhatCanBeDeliveredAndChecksInAWholeOrder()
        Dim confirmed = AddSupplierAndOrder(4)
        Dim confirmedID = confirmed.Field(Of Integer)("purchaseorderid")
        ' This is a lambda rather than a value, so each call runs the query again. The last assert
        ' therefore sees the list as it is after the delivery, not a list captured earlier.
        Dim listed = Function() RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.Get(Nothing, Nothing, 3, Nothing, Nothing).Data.AsEnumerable.Select(Function(r) r.Field(Of Integer)(Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID)).ToList
        Assert.Contains(confirmedID, listed())
        Assert.DoesNotContain(AddSupplierAndOrder(8).Field(Of Integer)("purchaseorderid"), listed())

        ' The order ID is given twice, and no line ID is given, so the whole order is checked in
        ' at depot 3 with its supplier. Once the movement succeeds, nothing on the order is left
        ' to deliver.
        Dim delivered = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(Nothing, 3, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, confirmedID, Nothing, confirmedID, Nothing, confirmed.Field(Of Integer)("supplierid"))
        Assert.True(delivered.Success, delivered.ExtendedErrorMessage)
        Assert.DoesNotContain(confirmedID, listed())
    End Sub

    ''' <summary>
    ''' All 12 bottles are delivered into stock location 3 and then 5 are returned to the supplier.
    ''' The stock return list for the order must report a return quantity of 5 on its line.
    ''' </summary>
    <Fact>
    Public Sub ReturnStockShowsWhatALineHasReturnedToTheSupplier()
        Dim order = AddSupplierAndOrder(4)
        Dim orderID = order.Field(Of Integer)("purchaseorderid")
        Dim lineID = AddRows("SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & orderID).Field(Of Integer)("purchaseorderlineid")
        ' Named arguments leave every other parameter of the movement at its default, so only the
        ' quantity, the line and the stock location are set.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)
        ' The return is made against the line, for 5 bottles, from stock location 3, where the
        ' delivery put the stock.
        Dim returned = RENNONOR.DataLayer.Movement_PurchaseStockReturn.Execute(Nothing, lineID, 5D, 3)
        Assert.True(returned.Success, returned.ExtendedErrorMessage)

        ' The list is filtered by the order ID, given as PurchaseOrderNo. Each order here has one
        ' line, so Rows(0) is that line.
        Dim line = RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.Get(PurchaseOrderNo:=orderID).Data.Rows(0)
        Assert.Equal(Of Decimal?)(5D, line.Field(Of Decimal?)(Silos.PurchaseOrderLine_StockReturnList.Fields.RETURNQTY))
    End Sub

    ''' <summary>
    ''' The line of 12 is checked in as 9 delivered and 3 not delivered. Both the stock return list
    ''' and the line itself must report 9 delivered, not the 12 ordered.
    ''' </summary>
    <Fact>
    Public Sub ReturnStockCountsAsDeliveredOnlyTheStockALineDelivered()
        ' A line of 12 checked in with 9 delivered and 3 not delivered
        Dim orderID = AddSupplierAndOrder(4).Field(Of Integer)("purchaseorderid")
        ' The single line of the new confirmed order is looked up, because the check-in below is
        ' done by line.
        Dim lineID = AddRows("SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & orderID).Field(Of Integer)("purchaseorderlineid")
        ' NonDeliveryQty records the 3 bottles that never arrived. The 9 plus 3 account for the
        ' whole line of 12.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=9D, NonDeliveryQty:=3D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)

        Assert.Equal(Of Decimal?)(9D, RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.Get(PurchaseOrderNo:=orderID).Data.Rows(0).Field(Of Decimal?)(Silos.PurchaseOrderLine_StockReturnList.Fields.DELIVERYQTY))
        ' The line's own DELIVERYQTY column is checked too, so both the list and the line editor's
        ' source show 9.
        Assert.Equal(Of Decimal?)(9D, RENNONOR.DataLayer.PurchaseOrderLine.Get(lineID).GetSingleValue(Of Decimal?)(Silos.PurchaseOrderLine.Fields.DELIVERYQTY))
    End Sub

    ''' <summary>
    ''' Of the line's 12, 6 are delivered, 2 are faulty and 1 is rejected, leaving 3 still to come.
    ''' Both delivery lists must show 8: leaving out the 1 rejected and the 3 outstanding counts the
    ''' 2 faulty bottles with the 6 delivered. The note tests then need the line's own note, not its
    ''' producer's, to appear in each list's Notes column.
    ''' </summary>
    <Fact>
    Public Sub DeliveriesAndDeliveryCheckInCountAsDeliveredOnlyTheStockALineDelivered()
        ' A line of 12 checked in with 6 delivered, 2 faulty and 1 rejected; 3 are still to come
        Dim orderID = AddSupplierAndOrder(4).Field(Of Integer)("purchaseorderid")
        ' The line has its own note; its wine's producer has another
        Dim lineID = AddRows("WITH r AS (INSERT INTO dbo.producer (producername, notes, isactive) VALUES ('PurchasingTests Producer', 'PurchasingTests producer note', true) RETURNING producerid)," &
            " l AS (UPDATE dbo.purchaseorderline SET notes = 'PurchasingTests line note' WHERE purchaseorderid = " & orderID & " RETURNING purchaseorderlineid, productid)," &
            " p AS (UPDATE dbo.product SET producerid = r.producerid FROM r, l WHERE product.productid = l.productid)" &
            " SELECT purchaseorderlineid FROM l").Field(Of Integer)("purchaseorderlineid")
        ' All four quantities are checked in by one movement. DeliveryStockLocationID 3 puts the
        ' received stock in depot 3's stock location.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=6D, FaultyQty:=2D, RejectQty:=1D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)

        ' The delivery list is filtered by the order ID, its second argument. One line per order
        ' makes Rows(0) this line.
        Assert.Equal(Of Decimal?)(8D, RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.Get(Nothing, orderID).Data.Rows(0).Field(Of Decimal?)(Silos.PurchaseOrderLine_DeliveryList.Fields.DELIVERYQTY))
        Dim checkIn = RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.Get(PurchaseOrderID:=orderID).Data.Rows(0)
        Assert.Equal(Of Decimal?)(8D, checkIn.Field(Of Decimal?)(Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYQTY))
        ' Each purchase line list's Notes column is the line's own note, not its producer's
        Assert.Equal("PurchasingTests line note", checkIn.Field(Of String)(Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.SHORTNOTES))
        ' The plain line list must show the same line note. Seeding a different producer note
        ' above lets a list that shows the producer's note fail this assert.
        Assert.Equal("PurchasingTests line note", RENNONOR.DataLayer.PurchaseOrderLine_List.Get(orderID).Data.Rows(0).Field(Of String)(Silos.PurchaseOrderLine_List.Fields.SHORTNOTES))
        ' A credit line of 1 at 1.00 with its own note is saved against both the order and the
        ' line. Reading it back must return that note in its SHORTNOTES column.
        Dim credit = RENNONOR.DataLayer.PurchaseOrderCreditLine.Save(1D, 1D, 1D, 5, "PurchasingTests credit note", Nothing, Nothing, orderID, lineID, Nothing)
        Assert.True(credit.Success, credit.ExtendedErrorMessage)
        Assert.Equal("PurchasingTests credit note", RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(CInt(credit.ReturnValue)).Data.Rows(0).Field(Of String)(Silos.PurchaseOrderCreditLine.Fields.SHORTNOTES))
    End Sub

    ''' <summary>A Not Stock Related credit request (no order line) of 15.00 added as the Credit Item editor saves it; returns the credit as it reads it back.</summary>
    Private Shared Function AddNotStockRelatedCredit() As DataRow
        ' The credit is 15.00 as 15 × 1.00, on a new confirmed order. No line ID is given, so the
        ' credit is not tied to any order line. Its ID comes back as ReturnValue and is read back
        ' through Get.
        Dim credit = RENNONOR.DataLayer.PurchaseOrderCreditLine.Save(15D, 1D, 15D, 4, Nothing, Nothing, Nothing, AddSupplierAndOrder(4).Field(Of Integer)("purchaseorderid"), Nothing, 1)
        Assert.True(credit.Success, credit.ExtendedErrorMessage)
        Return RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(CInt(credit.ReturnValue)).Data.Rows(0)
    End Function

    ''' <summary>
    ''' The credit is saved with no supplier argument, so the supplier name it reads back with must
    ''' come from the order's supplier.
    ''' </summary>
    <Fact>
    Public Sub ACreditRequestAddedInTheCreditItemEditorKeepsItsOrdersSupplier()
        Assert.Equal("PurchasingTests Supplier", AddNotStockRelatedCredit().Field(Of String)(Silos.PurchaseOrderCreditLine.Fields.SUPPLIERNAME))
    End Sub

    ''' <summary>
    ''' With no order line, the credit has nothing to summarise, so its line summary must come back
    ''' null rather than empty text.
    ''' </summary>
    <Fact>
    Public Sub ACreditRequestForNoOrderLineHasNoLineSummary()
        Assert.Null(AddNotStockRelatedCredit().Field(Of String)(Silos.PurchaseOrderCreditLine.Fields.ORDERLINESUMMARY))
    End Sub

    ''' <summary>
    ''' The order must be found both by searching "PO" followed by its number and by an empty
    ''' search, which lists every order.
    ''' </summary>
    <Fact>
    Public Sub ThePurchaseOrderSelectorFindsTheOrderNumberAndListsAllOnAnEmptySearch()
        Dim orderID = AddSupplierAndOrder(4).Field(Of Integer)("purchaseorderid")
        ' The lambda runs the search once for each text and checks whether any returned row
        ' carries this order's ID. It does not check how many rows come back.
        Dim found = Function(text As String) RENNONOR.DataLayer.PurchaseOrder_Search.Get(text, Nothing, Nothing).Data.AsEnumerable.Any(Function(r) r.Field(Of Integer?)(Silos.PurchaseOrder_Search.Fields.PURCHASEORDERID) = orderID)
        Assert.True(found("PO" & orderID))
        ' Nothing stands for the empty search box. The order must still be among the rows
        ' returned.
        Assert.True(found(Nothing))
    End Sub

    ''' <summary>
    ''' A stock location saved with no depot must fail. It must fail as a SQL validation error, so a
    ''' failure of any other kind, such as a connection error, does not pass the test.
    ''' </summary>
    <Fact>
    Public Sub AStockLocationWithoutItsDepotIsRefused()
        Dim saved = RENNONOR.DataLayer.StockLocation.Save(Nothing, Nothing, "PurchasingTests Bin")
        Assert.False(saved.Success)
        Assert.Equal(Constants.Enums.ErrorType.SQLValidation, saved.ErrorTypeID)
    End Sub

    ''' <summary>
    ''' A supplier invoice matched to a confirmed order must be listed under its supplier with its
    ''' invoice number. The reconciliation list is filtered from yesterday, so today's invoice falls
    ''' inside the date range.
    ''' </summary>
    <Fact>
    Public Sub AMatchedSupplierInvoiceIsListedUnderItsSupplierWithItsInvoiceNo()
        Dim order = AddSupplierAndOrder(4)
        Dim supplierID = order.Field(Of Integer)("supplierid")
        ' The three amounts are 60.00, 72.00 and 12.00, where 60 + 12 = 72. The invoice's ID comes
        ' back as ReturnValue and is passed to the reconciliation as an Integer.
        Dim invoice = RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "F5-INV-001", Nothing, supplierID, 60D, 72D, 12D)
        Assert.True(invoice.Success, invoice.ExtendedErrorMessage)
        Dim saved = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(CInt(invoice.ReturnValue), order.Field(Of Integer)("purchaseorderid"))
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' Single, below, also requires that this new supplier has exactly one matched invoice
        ' listed.
        Dim listed = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Get(Date.Today.AddDays(-1), Nothing, Nothing, supplierID)
        Assert.True(listed.Success, listed.ExtendedErrorMessage)
        Assert.Equal("F5-INV-001", listed.Data.AsEnumerable.Single.Field(Of String)(Silos.SupplierInvoiceReconciliation.Fields.INVOICENO))
    End Sub

    ''' <summary>
    ''' The order totals 120.00 and is matched with an invoice of 100.00. All 100.00 of the invoice
    ''' is allocated, 20.00 of the order stays unallocated, and a second, unmatched invoice of 50.00
    ''' stays wholly unallocated on the supplier's balance.
    ''' </summary>
    <Fact>
    Public Sub AnInvoiceMatchedWithALargerOrderIsFullyAllocatedAndTheRestOfTheOrderStaysUnallocated()
        Dim order = AddSupplierAndOrder(4)
        Dim supplierID = order.Field(Of Integer)("supplierid"), orderID = order.Field(Of Integer)("purchaseorderid")
        ' The totals are recalculated first so that the order carries its 120.00 before it is
        ' matched. Matching an order with no total would have nothing to allocate.
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(orderID).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID).Success)
        Dim invoice = RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "PT-INV-100", Nothing, supplierID, 100D, 120D, 20D)
        ' This 50.00 invoice is saved but never matched. It is the only amount that should remain
        ' on the supplier's unallocated invoice balance, since the 100.00 invoice is fully
        ' allocated.
        Assert.True(RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "PT-INV-50", Nothing, supplierID, 50D, 60D, 10D).Success)
        Dim saved = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(CInt(invoice.ReturnValue), orderID)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Assert.Equal(100D, RENNONOR.DataLayer.SupplierInvoiceReconciliation.Get(Nothing, Nothing, orderID).Data.Rows(0).Field(Of Decimal)(Silos.SupplierInvoiceReconciliation.Fields.ALLOCATEDAMT))
        ' 120.00 ordered less the 100.00 allocated leaves 20.00 of the order unallocated.
        Assert.Equal(20D, RENNONOR.DataLayer.PurchaseOrder_Unallocated.Get(supplierID).Data.Rows(0).Field(Of Decimal)(Silos.PurchaseOrder_Unallocated.Fields.TOTALUNALLOCATEDAMT))
        Assert.Equal(50D, RENNONOR.DataLayer.SupplierInvoice_Balance.Get(SupplierID:=supplierID).Data.Rows(0).Field(Of Decimal)(Silos.SupplierInvoice_Balance.Fields.UNALLOCATEDINVOICEAMT))
    End Sub

    ''' <summary>
    ''' The first match allocates 100.00: the order's 120.00 less the 20.00 credit, against the
    ''' 120.00 invoice. Once the credit is deleted and the order is 120.00 again, matching the same
    ''' pair a second time must bring the allocation up to the full 120.00, not leave it at 100.00.
    ''' </summary>
    <Fact>
    Public Sub MatchingAnInvoiceWithItsOrderAgainAllocatesWhatTheOrderGainedSinceTheFirstMatch()
        ' An order of 120 less a credit request of 20 is matched with an invoice of 120: 100 allocated, 20 left on the invoice
        Dim order = AddSupplierAndOrder(4)
        Dim supplierID = order.Field(Of Integer)("supplierid"), orderID = order.Field(Of Integer)("purchaseorderid")
        ' The credit of 20 × 1.00 has no order line, so it lowers the order's total rather than a
        ' line's.
        Dim credit = RENNONOR.DataLayer.PurchaseOrderCreditLine.Save(20D, 1D, 20D, 4, Nothing, Nothing, Nothing, orderID, Nothing, 1)
        ' After this recalculation the order stands at 120.00 − 20.00 = 100.00, which is all the
        ' first match can allocate.
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(orderID).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID).Success)
        Dim invoiceID = CInt(RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "PT-INV-120", Nothing, supplierID, 120D, 144D, 24D).ReturnValue)
        ' The invoice is 120.00, 144.00 and 24.00 (120 + 24 = 144). Matching it against the 100.00
        ' order leaves 20.00 of the invoice unallocated.
        Assert.True(RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(invoiceID, orderID).Success)
        ' The supplier turns the credit down: it is deleted and the order is 120 again; the invoice and the order are matched again
        Assert.True(RENNONOR.DataLayer.PurchaseOrderCreditLine.Delete(CInt(credit.ReturnValue)).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID).Success)
        Dim saved = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(invoiceID, orderID)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' The allocation read back for the order is the full 120.00, so the second match has added
        ' the 20.00 the order gained.
        Assert.Equal(120D, RENNONOR.DataLayer.SupplierInvoiceReconciliation.Get(Nothing, Nothing, orderID).Data.Rows(0).Field(Of Decimal)(Silos.SupplierInvoiceReconciliation.Fields.ALLOCATEDAMT))
    End Sub

    ''' <summary>
    ''' A stock take and one item of it are inserted. Deleting the stock take must remove both, so
    ''' the combined count of stock-take rows and item rows for its ID must be 0.
    ''' </summary>
    <Fact>
    Public Sub DiscardingAStockTakeRemovesItAndItsItems()
        ' The item's RETURNING clause returns the stock take's ID, which gives AddRows its one
        ' row.
        Dim stockTakeID = AddRows("WITH t AS (INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 1) RETURNING stocktakeid)" &
            " INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, actualitemqty) SELECT stocktakeid, 3, 5 FROM t RETURNING stocktakeid").Field(Of Integer)("stocktakeid")

        Dim deleted = RENNONOR.DataLayer.StockTake.Delete(stockTakeID)
        Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
        ' The two counts are added in one query and cast to int, so that one Integer field checks
        ' both tables at once.
        Assert.Equal(0, AddRows("SELECT ((SELECT count(*) FROM dbo.stocktake WHERE stocktakeid = " & stockTakeID & ") + (SELECT count(*) FROM dbo.stocktakeitem WHERE stocktakeid = " & stockTakeID & "))::int AS n").Field(Of Integer)("n"))
    End Sub

    ''' <summary>
    ''' The same check as for the stock take, for a pick list with one item: after the delete, no
    ''' pick-list or item row for its ID is left.
    ''' </summary>
    <Fact>
    Public Sub DiscardingAPickListRemovesItAndItsItems()
        Dim pickListID = AddRows("WITH l AS (INSERT INTO dbo.picklist (fromlocationid, tolocationid, stocktypeid) VALUES (3, 1, 1) RETURNING picklistid)" &
            " INSERT INTO dbo.picklistitem (picklistid, actualitemqty) SELECT picklistid, 0 FROM l RETURNING picklistid").Field(Of Integer)("picklistid")

        Dim deleted = RENNONOR.DataLayer.PickList.Delete(pickListID)
        Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
        Assert.Equal(0, AddRows("SELECT ((SELECT count(*) FROM dbo.picklist WHERE picklistid = " & pickListID & ") + (SELECT count(*) FROM dbo.picklistitem WHERE picklistid = " & pickListID & "))::int AS n").Field(Of Integer)("n"))
    End Sub

    ''' <summary>
    ''' The stock take's value difference must count only the counted items. Item 1, counted 8
    ''' against 6 expected at 7.00, gives +14. Item 2, counted 4 against 6 at 6.00, gives −12. Item
    ''' 3 is not counted (actual NULL) and adds nothing. So both the stock-take list and the item
    ''' totals must show 14 − 12 = 2.
    ''' </summary>
    <Fact>
    Public Sub AStockTakesValueDifferenceCountsOnlyTheCountedLines()
        Dim stockTakeID = AddRows("INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 2) RETURNING stocktakeid").Field(Of Integer)("stocktakeid")
        ' The third item, 36 expected and not counted, is the only item with a product. Its NULL
        ' actual quantity is what the last assert below picks it out by.
        AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, expecteditemqty, itemcostprice, actualitemqty, productid) VALUES" &
            " (" & stockTakeID & ", 3, 6, 7, 8, NULL), (" & stockTakeID & ", 3, 6, 6, 4, NULL), (" & stockTakeID & ", 3, 36, 7, NULL, (SELECT productid FROM p)) RETURNING stocktakeid")

        ' The stock-take list holds every stock take, so the row is picked out by this test's ID.
        ' Single also fails the test if that ID is listed twice.
        Dim listed = RENNONOR.DataLayer.StockTake_List.Get().Data.AsEnumerable().Single(Function(r) r.Field(Of Integer?)(Silos.StockTake_List.Fields.STOCKTAKEID) = stockTakeID)
        Assert.Equal(2D, listed.Field(Of Decimal)(Silos.StockTake_List.Fields.COSTPRICEDIFFERENCE))
        Dim totals = RENNONOR.DataLayer.StocktakeItem_Totals.Get(StockTakeID:=stockTakeID).Data.AsEnumerable()
        ' The item totals are summed in code with null differences taken as 0, so an uncounted row
        ' that carries a null value does not break the sum.
        Assert.Equal(2D, totals.Sum(Function(r) If(r.Field(Of Decimal?)(Silos.StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE), 0D)))
        ' The uncounted row's quantity difference must stay null rather than becoming −36, the
        ' value it would take if a missing count were read as 0.
        Assert.Null(totals.Single(Function(r) r.Field(Of Decimal?)(Silos.StocktakeItem_Totals.Fields.ACTUALITEMQTY) Is Nothing).Field(Of Decimal?)(Silos.StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE))
    End Sub

    ''' <summary>
    ''' One product counted in two places, stock location 3 and no stock location, must give one
    ''' totals row. Its actual quantity is 5 + 26 = 31. The expected quantity of 24 on each item
    ''' adds up to 48, so the difference is 31 − 48 = −17.
    ''' </summary>
    <Fact>
    Public Sub AProductCountedInTwoPlacesIsOneRowOfTheStockTakesTotals()
        ' The VALUES list is cross-joined with the stock take and the product, so one INSERT adds
        ' both items. Each item gets the same product, expected quantity and cost.
        Dim stockTakeID = AddRows("WITH t AS (INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 2) RETURNING stocktakeid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, stocklocationid, productid, expecteditemqty, itemcostprice, actualitemqty)" &
            " SELECT t.stocktakeid, 3, sl.stocklocationid, p.productid, 24, 7, sl.qty FROM t, p, (VALUES (3, 5), (NULL, 26)) sl (stocklocationid, qty) RETURNING stocktakeid").Field(Of Integer)("stocktakeid")

        ' Single fails the test if the two items come back as two rows rather than one.
        Dim total = RENNONOR.DataLayer.StocktakeItem_Totals.Get(StockTakeID:=stockTakeID).Data.AsEnumerable().Single()
        Assert.Equal(31D, total.Field(Of Decimal)(Silos.StocktakeItem_Totals.Fields.ACTUALITEMQTY))
        Assert.Equal(-17D, total.Field(Of Decimal)(Silos.StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE))
    End Sub

    ''' <summary>
    ''' An existing item holds 26 bottles, against 36 expected at a cost of 8.00. Saving a new item
    ''' of 5 for the same product, with no cost given, must take the product's cost of 8.00. The
    ''' totals are then 31 × 8 = 248 for the line cost and (31 − 36) × 8 = −40 for the difference.
    ''' </summary>
    <Fact>
    Public Sub AnItemAddedToAStockTakeTakesTheProductsCostPrice()
        ' The product is inserted with an item cost of 8. The new bin b is returned so that the
        ' added item can be saved into a different stock location from the existing item.
        Dim rows = AddRows("WITH t AS (INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 2) RETURNING stocktakeid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid, itemcostprice) VALUES ('PurchasingTests Wine', true, 1, 8) RETURNING productid)," &
            " b AS (INSERT INTO dbo.stocklocation (locationid, stocklocationname) VALUES (3, 'PurchasingTests Bin') RETURNING stocklocationid)," &
            " i AS (INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, stocklocationid, productid, expecteditemqty, itemcostprice, actualitemqty) SELECT t.stocktakeid, 3, 3, p.productid, 36, 8, 26 FROM t, p)" &
            " SELECT t.stocktakeid, p.productid, b.stocklocationid FROM t, p, b")
        Dim stockTakeID = rows.Field(Of Integer)("stocktakeid")

        ' No cost price is passed to this save. The 248 total below can only come out if the
        ' product's 8.00 is taken.
        Dim added = RENNONOR.DataLayer.StocktakeItem.Save(5D, rows.Field(Of Integer)("productid"), rows.Field(Of Integer)("stocklocationid"), stockTakeID, Nothing)
        Assert.True(added.Success, added.ExtendedErrorMessage)
        Dim total = RENNONOR.DataLayer.StocktakeItem_Totals.Get(StockTakeID:=stockTakeID).Data.AsEnumerable().Single()
        Assert.Equal(248D, total.Field(Of Decimal)(Silos.StocktakeItem_Totals.Fields.LINECOSTPRICE))
        Assert.Equal(-40D, total.Field(Of Decimal)(Silos.StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE))
    End Sub

    ''' <summary>
    ''' The order line's 18 bottles are delivered under rotation PT-ROT1 into depot 127 and then
    ''' moved to rotation PT-ROT3. The purchase search must offer one holding of all 18 under
    ''' PT-ROT3, named by its order and line. A sale of 6 bottles tied to that line and rotation
    ''' must then dispatch.
    ''' </summary>
    <Fact>
    Public Sub BondedStockTransferredToANewRotationIsOfferedUnderItAndASaleOfItDispatches()
        ' Client type 3 and order status 4 are used for both the purchase and, below, the sale.
        ' The single cross-joined row returns the order, the line, the product and the client.
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)," &
            " l AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 18, 6, 60, 'PT-ROT1' FROM o, p RETURNING purchaseorderid, purchaseorderlineid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)" &
            " SELECT l.purchaseorderid, l.purchaseorderlineid, p.productid, c.clientid FROM l, p, c")
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), productID = rows.Field(Of Integer)("productid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=18D, PurchaseOrderLineID:=lineID).Success)
        ' The move is made at depot 127 with no second depot, from line and rotation PT-ROT1 to
        ' PT-ROT3, so the stock stays in the same bond under its new rotation.
        Dim moved = RENNONOR.DataLayer.BondedStock_Multi.Execute(127, Nothing, "PT-ROT3", lineID, "PT-ROT1")
        Assert.True(moved.Success, moved.ExtendedErrorMessage)

        Dim offered = RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.Get(Nothing, 127, productID, Nothing).Data.Rows
        ' Exactly one row, so no holding must be left behind under PT-ROT1.
        Assert.Equal(1, offered.Count)
        Assert.Equal("PT-ROT3", offered(0).Field(Of String)(Silos.BondedStockPurchaseSummary_Search.Fields.ROTATIONNO))
        Assert.Equal(18D, offered(0).Field(Of Decimal)(Silos.BondedStockPurchaseSummary_Search.Fields.CURRENTSTOCKQTY))
        ' The holding's order text is "PO", then the order ID, "/" and the line ID.
        Assert.Equal("PO" & rows.Field(Of Integer)("purchaseorderid") & "/" & lineID, offered(0).Field(Of String)(Silos.BondedStockPurchaseSummary_Search.Fields.PURCHASEORDERLINENOTEXT))

        ' The sales line's dispatch and delivery rotations are PT-ROT3 and it is related to the
        ' purchase line. The dispatch below must find the moved stock through those.
        Dim sale = AddRows(
            "WITH o AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) VALUES (" & rows.Field(Of Integer)("clientid") & ", 3, 3, 4, 127, 127) RETURNING salesorderid)" &
            " INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, itemprice, batchsize, dispatchrotationno, deliveryrotationno, relatedpurchaseorderlineid)" &
            " SELECT salesorderid, " & productID & ", 1, 6, 10, 6, 'PT-ROT3', 'PT-ROT3', " & lineID & " FROM o RETURNING salesorderid")
        Dim dispatched = RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(SalesOrderID:=sale.Field(Of Integer)("salesorderid"), IsSaleProcess:=True)
        Assert.True(dispatched.Success, dispatched.ExtendedErrorMessage)
    End Sub

    ''' <summary>
    ''' A client's 6 bottles, sold from a delivered bonded line, are transferred from depot 127 to
    ''' depot 2 under a new rotation. Once the summary is rebuilt, the client's overview must show
    ''' them at depot 2 under PT-CHB2. The history of the sales line must list a 6-bottle move at
    ''' depot 2.
    ''' </summary>
    <Fact>
    Public Sub AClientsBondedStockTransferredToAnotherDepotIsShownThereAndItsHistoryListsTheMove()
        ' The whole chain is added in one batch: supplier, product, bonded order and line at 127,
        ' client, sales order and a sales line of 6 related to the purchase line. The final
        ' RETURNING uses a subquery to hand back the client ID, which no CTE in the INSERT's FROM
        ' list provides.
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)," &
            " l AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 18, 6, 60, 'PT-CHB1' FROM o, p RETURNING purchaseorderlineid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " so AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 4, 127, 127 FROM c RETURNING salesorderid)" &
            " INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, itemprice, batchsize, dispatchrotationno, deliveryrotationno, relatedpurchaseorderlineid)" &
            " SELECT so.salesorderid, p.productid, 1, 6, 10, 6, 'PT-CHB1', 'PT-CHB1', l.purchaseorderlineid FROM so, p, l RETURNING salesorderid, salesorderlineid, relatedpurchaseorderlineid, (SELECT clientid FROM c) AS clientid")
        Dim lineID = rows.Field(Of Integer)("relatedpurchaseorderlineid"), clientID = rows.Field(Of Integer)("clientid")
        ' The delivery comes before the dispatch: the sale of 6 needs the 18 delivered bottles in
        ' bond to dispatch from.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=18D, PurchaseOrderLineID:=lineID).Success)
        Assert.True(RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(SalesOrderID:=rows.Field(Of Integer)("salesorderid"), IsSaleProcess:=True).Success)

        ' The second argument, 2, sends the moved stock to depot 2, where the earlier test passed
        ' Nothing and kept the stock at 127.
        Dim moved = RENNONOR.DataLayer.BondedStock_Multi.Execute(127, 2, "PT-CHB2", lineID, "PT-CHB1")
        Assert.True(moved.Success, moved.ExtendedErrorMessage)
        ' The summary is a populated table, so it is rebuilt after the move. Without this step,
        ' the list would not show the move yet.
        Assert.True(RENNONOR.DataLayer.BondedStockSaleSummary_Populate.Execute().Success)

        Dim overview = RENNONOR.DataLayer.BondedStockSaleSummary_List.Get(ClientID:=clientID).Data.Rows(0)
        Assert.Equal(2, overview.Field(Of Integer?)(Silos.BondedStockSaleSummary_List.Fields.LOCATIONID))
        Assert.Equal("PT-CHB2", overview.Field(Of String)(Silos.BondedStockSaleSummary_List.Fields.ROTATIONNO))
        ' The history is read for the client and the sales line. The Contains predicate needs both
        ' depot 2 and a quantity of 6 on the same row.
        Dim history = RENNONOR.DataLayer.BondedStockSaleDetails.Get(clientID, Nothing, rows.Field(Of Integer)("salesorderlineid")).Data.AsEnumerable
        Assert.Contains(history, Function(r) r.Field(Of Integer?)(Silos.BondedStockSaleDetails.Fields.LOCATIONID) = 2 AndAlso r.Field(Of Decimal)(Silos.BondedStockSaleDetails.Fields.ITEMQTY) = 6D)
    End Sub

    ''' <summary>
    ''' The client's 6 bottles in bond are offered through a bonded broking offer at 20.00 a bottle.
    ''' The combined broking report must price them at 20.00, with a selling value of 6 × 20 =
    ''' 120.00 and a client value 12.00 lower, 108.00.
    ''' </summary>
    <Fact>
    Public Sub TheCombinedBrokingReportPricesAClientsBondedStockAtItsBondedStockBrokingOffer()
        ' fn_movement_add is called in the SELECT, so the client's stock under PT-CBR1 is added in
        ' the same batch that returns the product and client IDs.
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)" &
            " SELECT p.productid, c.clientid, dbo.fn_movement_add(25, p.productid, 4, 5, 6, c.clientid, 'PT-CBR1') FROM p, c")
        Dim productID = rows.Field(Of Integer)("productid"), clientID = rows.Field(Of Integer)("clientid")
        ' The offer is saved for the client, product and rotation at depot 127, with 20.00 among
        ' its amounts. The report's prices below must come from this offer.
        Dim offered = RENNONOR.DataLayer.BrokingBondedStock.Save(6, Nothing, clientID, 2D, 20D, 6D, 127, Nothing, productID, "PT-CBR1", Nothing)
        Assert.True(offered.Success, offered.ExtendedErrorMessage)

        Dim combined = RENNONOR.DataLayer.BrokingStock_CombinedList.Get(ClientID:=clientID).Data.Rows(0)
        Assert.Equal(Of Decimal?)(20D, combined.Field(Of Decimal?)(Silos.BrokingStock_CombinedList.Fields.ITEMPRICEEXCVAT))
        Assert.Equal(Of Decimal?)(120D, combined.Field(Of Decimal?)(Silos.BrokingStock_CombinedList.Fields.TOTALSELLINGVALUE))
        Assert.Equal(Of Decimal?)(108D, combined.Field(Of Decimal?)(Silos.BrokingStock_CombinedList.Fields.TOTALBROKINGCLIENTVALUE))
    End Sub

    ''' <summary>
    ''' 12 bottles are delivered in bond. 5 are then duty paid (pick list type 2) and those same 5
    ''' redeemed to depot 3 (type 4). A new type-2 pick list must show 5 duty paid and 12 − 5 = 7
    ''' not. Counting the redemption as a second duty payment would inflate the duty-paid figure.
    ''' The 5 redeemed must also be in stock at depot 3.
    ''' </summary>
    <Fact>
    Public Sub BondedStockDutyPaidAndThenRedeemedFromBondCountsOnceAsDutyPaid()
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)" &
            " INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 12, 6, 60, 'PT-DPR1' FROM o, p RETURNING purchaseorderlineid, productid")
        ' The RETURNING clause of the line's INSERT gives both the line and its product, with no
        ' extra SELECT needed.
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), productID = rows.Field(Of Integer)("productid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID).Success)
        ' 5 duty paid in bond (BS Duty Payment), then those 5 taken out of bond to depot 3 (BS Duty Paid Redemption)
        For Each pickListType In {2, 4}
            ' CType(Nothing, Integer?) is needed because If(cond, 3, Nothing) on its own would be
            ' typed Integer, making Nothing a 0. That would give the duty payment a to-depot of 0
            ' instead of none. Only the redemption, type 4, goes to depot 3.
            Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, pickListType, Nothing, 127, If(pickListType = 4, 3, CType(Nothing, Integer?)), Nothing, Nothing).ReturnValue
            ' Each pick list gets one item of 5 bottles from the line's PT-DPR1 holding. No stock
            ' location is given, as the screens save it.
            Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(5D, pickList, Nothing, Nothing, "PT-DPR1", Nothing, Nothing, productID, lineID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
            ' The processing call depends on the type: a duty-only purchase for type 2 and a
            ' duty-paid redemption for type 4. Each must succeed before the next pick list is
            ' added.
            Dim processed = If(pickListType = 2, RENNONOR.DataLayer.BondedPickList_OurDutyOnlyPurchase.Execute(pickList), RENNONOR.DataLayer.BondedPickList_OurDutyPaidRedemption.Execute(pickList))
            Assert.True(processed.Success, processed.ExtendedErrorMessage)
        Next

        ' A new, unprocessed type-2 pick list is saved only to read what it offers.
        Dim nextPickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 2, Nothing, 127, Nothing, Nothing, Nothing).ReturnValue
        Dim item = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=nextPickList, ProductID:=productID).Data.Rows(0)
        Assert.Equal(5D, item.Field(Of Decimal)(Silos.BondedPickListItem_List.Fields.DUTYPAIDITEMQTY))
        Assert.Equal(7D, item.Field(Of Decimal)(Silos.BondedPickListItem_List.Fields.DUTYUNPAIDITEMQTY))
        ' the redeemed 5 are in stock at the To Depot (its item names no stock location, as the screens save it)
        Assert.Equal(5D, AddRows("SELECT dbo.fn_stock_qty(" & productID & ", dbo.fn_location_stocklocationid(3)) AS qty").Field(Of Decimal)("qty"))
    End Sub

    ''' <summary>
    ''' The bond's own supplier is the test supplier, so the duty-only order that paying duty on its
    ''' stock creates must name that supplier on its lines.
    ''' </summary>
    <Fact>
    Public Sub ABSDutyPaymentsDutyOnlyOrderLinesAreTheDutySuppliersAsTheOrderIs()
        ' A bond whose duty supplier is the test supplier, and 12 bottles bought in bond and delivered there
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " b AS (INSERT INTO dbo.location (locationname, locationtypeid, supplierid, isactive) SELECT 'PurchasingTests Bond', 3, supplierid, true FROM s RETURNING locationid, supplierid)," &
            " sl AS (INSERT INTO dbo.stocklocation (locationid, stocklocationname) SELECT locationid, 'PurchasingTests Bond Main' FROM b RETURNING stocklocationid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, locationid, 3, 1, 4 FROM b RETURNING purchaseorderid, supplierid, deliverylocationid)" &
            " INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 12, 6, 60, 'PT-DUTY1' FROM o, p RETURNING purchaseorderlineid, productid, (SELECT deliverylocationid FROM o) AS bondid, (SELECT stocklocationid FROM sl)")
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), bondID = rows.Field(Of Integer)("bondid")
        ' The 12 bottles are delivered into the bond's own stock location, returned by the setup
        ' batch, rather than depot 3's.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=rows.Field(Of Integer)("stocklocationid")).Success)
        Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 2, Nothing, bondID, Nothing, Nothing, Nothing).ReturnValue
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(5D, pickList, Nothing, Nothing, "PT-DUTY1", Nothing, Nothing, rows.Field(Of Integer)("productid"), lineID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        ' Processing the type-2 pick list creates the duty-only purchase order. Its ID is then
        ' read from the pick list's related order column.
        Dim processed = RENNONOR.DataLayer.BondedPickList_OurDutyOnlyPurchase.Execute(pickList)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        Dim dutyOrderID = AddRows("SELECT relatedpurchaseorderid FROM dbo.bondedpicklist WHERE bondedpicklistid = " & pickList).Field(Of Integer)("relatedpurchaseorderid")
        ' The analysis list is filtered by that order's ID, and its first line is checked for the
        ' supplier.
        Dim line = RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.Get(PurchaseOrderNo:=dutyOrderID).Data.Rows(0)
        Assert.Equal("PurchasingTests Supplier", line.Field(Of String)(Silos.PurchaseOrderLine_AnalysisList.Fields.SUPPLIERNAME))
    End Sub

    ''' <summary>
    ''' Three movements of 36, −10 and 20 leave 46 in stock. All three are made now, so all 46 must
    ''' fall in the first age band and the total stock must also be 46.
    ''' </summary>
    <Fact>
    Public Sub AgedStockSplitsTheStockHeldByTheAgeOfTheReceiptsItCameFrom()
        Dim productID = AddRows("INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid").Field(Of Integer)("productid")
        ' Each string holds the arguments of one fn_movement_add call. They differ in the first,
        ' third and fourth values as well as the quantity. The loop runs one SELECT for each.
        For Each move In {"8, " & productID & ", 3, 1, 36", "10, " & productID & ", 3, 1, -10", "8, " & productID & ", 4, 3, 20"}
            AddRows("SELECT dbo.fn_movement_add(" & move & ")")
        Next

        Dim aged = RENNONOR.DataLayer.Product_AgedStockReport.Get(ProductID:=productID).Data.Rows(0)
        Assert.Equal(46, aged.Field(Of Integer?)(Silos.Product_AgedStockReport.Fields.AGE30DAYS))
        Assert.Equal(46D, aged.Field(Of Decimal)(Silos.Product_AgedStockReport.Fields.STOCKQTY))
    End Sub

    ''' <summary>
    ''' A price of 90.00 for 6 is saved on product A and then saved again under its own ID on
    ''' product B. A must lose its price text, and B must show 90 / 6 = 15.00 as "15.00 (6 x
    ''' 90.00)".
    ''' </summary>
    <Fact>
    Public Sub ASupplierPriceMovedToAnotherProductLeavesTheFirstProduct()
        Dim rows = AddSupplierAndOrder(1)
        Dim productA = rows.Field(Of Integer)("productid")
        Dim productB = AddRows("INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine B', true, 1) RETURNING productid").Field(Of Integer)("productid")
        Dim saved = RENNONOR.DataLayer.SupplierPrice.Save(90D, 6, productA, Nothing, rows.Field(Of Integer)("supplierquoteid"))
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' Passing saved.ReturnValue as the price ID edits the existing price rather than adding a
        ' second one. Only then is A left without any price.
        Dim moved = RENNONOR.DataLayer.SupplierPrice.Save(90D, 6, productB, saved.ReturnValue, rows.Field(Of Integer)("supplierquoteid"))
        Assert.True(moved.Success, moved.ExtendedErrorMessage)

        ' GetSingleValue returns null here, so product A has no supplier price text at all once
        ' the price has moved.
        Assert.Null(RENNONOR.DataLayer.Product.Get(productA).GetSingleValue(Of String)(Silos.Product.Fields.SUPPLIERITEMPRICETEXT))
        Assert.Equal("15.00 (6 x 90.00)", RENNONOR.DataLayer.Product.Get(productB).GetSingleValue(Of String)(Silos.Product.Fields.SUPPLIERITEMPRICETEXT))
    End Sub

    ''' <summary>
    ''' The quote is added with stock type 3 in AddSupplierAndOrder. Saving it with stock type 1
    ''' must bring its one price along, so the price list for stock type 1 and this quote then holds
    ''' one row.
    ''' </summary>
    <Fact>
    Public Sub AQuotesPricesTakeTheStockTypeTheQuoteIsChangedTo()
        Dim rows = AddSupplierAndOrder(1)
        Dim quoteID = rows.Field(Of Integer)("supplierquoteid")
        Assert.True(RENNONOR.DataLayer.SupplierPrice.Save(90D, 6, rows.Field(Of Integer)("productid"), Nothing, quoteID).Success)

        ' Supplier Quotes, the quote's editor: Stock Type Bonded -> Duty Paid, Save.
        Dim changed = RENNONOR.DataLayer.SupplierQuote.Save(True, 1, rows.Field(Of Integer)("supplierid"), quoteID, "PurchasingTests Quote")
        Assert.True(changed.Success, changed.ExtendedErrorMessage)

        Assert.Equal(1, RENNONOR.DataLayer.SupplierPrice_List.Get(stockTypeID:=1, supplierQuoteID:=quoteID).Data.Rows.Count)
    End Sub

    ''' <summary>
    ''' A supplier price deleted by its ID must leave the product without supplier price text.
    ''' </summary>
    <Fact>
    Public Sub AProductsSupplierPriceCanBeDeletedInItsEditor()
        Dim rows = AddSupplierAndOrder(1)
        Dim productID = rows.Field(Of Integer)("productid")
        Dim saved = RENNONOR.DataLayer.SupplierPrice.Save(90D, 6, productID, Nothing, rows.Field(Of Integer)("supplierquoteid"))
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' Product Details, Supplier Price >>, Delete.
        Dim deleted = RENNONOR.DataLayer.SupplierPrice.Delete(saved.ReturnValue)

        Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
        Assert.Null(RENNONOR.DataLayer.Product.Get(productID).GetSingleValue(Of String)(Silos.Product.Fields.SUPPLIERITEMPRICETEXT))
    End Sub

    ''' <summary>
    ''' A client's 12 bottles of duty-paid broking stock are moved to depot 3. A sale of 6, with the
    ''' client as the selling client, must dispatch from that stock. It must leave the client
    ''' holding 12 − 6 = 6 at depot 3 and move the sales order to status 6.
    ''' </summary>
    <Fact>
    Public Sub DutyPaidBrokingStockMovedToAnotherDepotIsSoldFromTheSellersStockThere()
        ' Two clients are added, the seller and the buyer, and the seller's stock under PT-MBS1 is
        ' added in the same SELECT.
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " b AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Buyer', 3, true) RETURNING clientid)" &
            " SELECT p.productid, c.clientid, b.clientid AS buyerid, dbo.fn_movement_add(29, p.productid, 4, 2, 12, c.clientid, 'PT-MBS1') FROM p, c, b")
        Dim productID = rows.Field(Of Integer)("productid"), clientID = rows.Field(Of Integer)("clientid")
        ' Move Stock (Inv Main to Unit Main) as the Move Broking Stock screen saves the row it opens on
        Dim stock = RENNONOR.DataLayer.Movement_CurrentStock_Editor.Get(RENNONOR.DataLayer.Movement_BrokingStock.Get(ClientID:=clientID).GetSingleValue(Of Integer?)(Silos.Movement_BrokingStock.Fields.MINCURRENTSTOCKID))
        ' A lambda that reads one Integer? field of the editor row by its name. It keeps the move
        ' call below short.
        Dim value = Function(name As String) stock.GetSingleValue(Of Integer?)(name)
        ' The move takes the row's client, stock location, product and stock type, with all 12
        ' bottles, and sends them to depot 3.
        Dim moved = RENNONOR.DataLayer.Movement_StockMove.Execute(value(Silos.Movement_CurrentStock_Editor.Fields.CLIENTID), value(Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID), Nothing,
            value(Silos.Movement_CurrentStock_Editor.Fields.PRODUCTID), 12D, value(Silos.Movement_CurrentStock_Editor.Fields.STOCKTYPEID), 3)
        Assert.True(moved.Success, moved.ExtendedErrorMessage)

        ' The sale is made by the buyer, with the seller as the selling client, at stock type 2.
        ' Both the sale depot and the dispatch depot are 3, so the dispatch must draw on the
        ' seller's moved stock there.
        Dim salesOrderID = AddRows(
            "WITH o AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, sellingclientid, salelocationid, dispatchlocationid) VALUES (" & rows.Field(Of Integer)("buyerid") & ", 3, 2, 4, " & clientID & ", 3, 3) RETURNING salesorderid)" &
            " INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, itemprice, batchsize) SELECT salesorderid, " & productID & ", 1, 6, 10, 6 FROM o RETURNING salesorderid").Field(Of Integer)("salesorderid")
        Dim dispatched = RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(SalesOrderID:=salesOrderID, IsSaleProcess:=True)
        Assert.True(dispatched.Success, dispatched.ExtendedErrorMessage)
        Dim held = RENNONOR.DataLayer.Movement_BrokingStock.Get(ClientID:=clientID)
        ' After the dispatch the seller's broking stock must be at depot 3 only, with 6 left.
        ' GetSingleValue reads the single row the list returns.
        Assert.Equal(CType(3, Integer?), held.GetSingleValue(Of Integer?)(Silos.Movement_BrokingStock.Fields.LOCATIONID))
        Assert.Equal(CType(6D, Decimal?), held.GetSingleValue(Of Decimal?)(Silos.Movement_BrokingStock.Fields.STOCKQTY))
        Assert.Equal(CType(6, Integer?), RENNONOR.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORDERSTATUSID))
    End Sub

    ''' <summary>
    ''' A sales line dispatched 24 bottles under PT-BSS1. The three movements below add 24 and then
    ''' move 12 of them out again, so the rotation selector must offer 24 − 12 = 12 still in bond
    ''' and leave out the 12 made duty paid.
    ''' </summary>
    <Fact>
    Public Sub TheRotationSelectorOffersASaleLinesStockStillInBondAndNotWhatWasMadeDutyPaid()
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " o AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 6, 127, 127 FROM c RETURNING salesorderid, clientid)" &
            " INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, dispatchedqty, itemprice, batchsize, dispatchrotationno) SELECT o.salesorderid, p.productid, 1, 24, 24, 10, 6, 'PT-BSS1' FROM o, p" &
            " RETURNING salesorderlineid, productid, (SELECT clientid FROM c) AS clientid")
        ' A template for the shared arguments. {0} and {1} are the two values that change from one
        ' movement to the next. The sales line ID is passed by name through the function's
        ' p_salesorderlineid parameter.
        Dim args = rows.Field(Of Integer)("productid") & ", 4, {0}, {1}, " & rows.Field(Of Integer)("clientid") & ", 'PT-BSS1', p_salesorderlineid => " & rows.Field(Of Integer)("salesorderlineid")
        ' 24 bought in bond, then 12 of them duty paid (CBS Duty Payment)
        For Each move In {"25, " & String.Format(args, 5, 24), "28, " & String.Format(args, 5, -12), "29, " & String.Format(args, 2, 12)}
            AddRows("SELECT dbo.fn_movement_add(" & move & ")")
        Next
        ' The summary is a populated table, so it is rebuilt before the selector is read.
        Assert.True(RENNONOR.DataLayer.BondedStockSaleSummary_Populate.Execute().Success)

        Dim offered = RENNONOR.DataLayer.BondedStockSaleSummary_Search.Get(ClientID:=rows.Field(Of Integer)("clientid"))
        Assert.Equal(CType(12D, Decimal?), offered.GetSingleValue(Of Decimal?)(Silos.BondedStockSaleSummary_Search.Fields.CURRENTSTOCKQTY))
    End Sub

    ''' <summary>
    ''' A new depot with a main stock location and a Bin B holds all 24 bottles in Bin B. Depot 1
    ''' has a target of 6 to 12. The pick list must take its item from Bin B, and confirming it must
    ''' move 12 bottles, leaving 12 in the bin and 12 at depot 1.
    ''' </summary>
    <Fact>
    Public Sub APickListTakesAnItemFromTheStockLocationWhereItsStockLies()
        ' A fresh random suffix gives the depot a name no earlier test run has used.
        Dim depotName = "Test depot " & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The new depot's ID comes back as ReturnValue and is used both for its stock locations
        ' and to save the depot again below.
        Dim depot = RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, depotName, 2, Nothing, Nothing, Nothing)
        Assert.True(depot.Success, depot.ExtendedErrorMessage)
        Dim mainID As Integer? = RENNONOR.DataLayer.StockLocation.Save(depot.ReturnValue, Nothing, "Main").ReturnValue
        ' The depot is saved again, by its own ID, now with the new Main stock location in the
        ' third argument. This gives the depot a main stock location that differs from the bin
        ' holding the stock.
        Assert.True(RENNONOR.DataLayer.Location.Save(Nothing, Nothing, mainID, Nothing, True, depot.ReturnValue, depotName, 2, Nothing, Nothing, Nothing).Success)
        Dim binID As Integer = RENNONOR.DataLayer.StockLocation.Save(depot.ReturnValue, Nothing, "Bin B").ReturnValue
        ' 24 in Bin B only, and a BoA stock target of 12.
        Dim productID = AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " INSERT INTO dbo.stocktarget (locationid, productid, minqty, maxqty) SELECT 1, productid, 6, 12 FROM p RETURNING productid").Field(Of Integer)("productid")
        ' The stock is added only to Bin B, so the pick list cannot find any of it in the Main
        ' stock location.
        Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productID, StockLocationID:=binID, StockQty:=24D, StockTypeID:=1).Success)

        ' The pick list runs from the new depot. Its ID comes back as ReturnValue.
        Dim pickListID As Integer = RENNONOR.DataLayer.PickList.Save(depot.ReturnValue, Nothing, True, 1, 1, Nothing).ReturnValue
        Assert.Equal("Bin B", RENNONOR.DataLayer.PickListItem.Get(PickListID:=pickListID, ProductID:=productID).GetSingleValue(Of String)(Silos.PickListItem.Fields.FROMSTOCKLOCATIONNAME))
        Dim confirmed = RENNONOR.DataLayer.PickList_Confirm.Execute(pickListID)
        Assert.True(confirmed.Success, confirmed.ExtendedErrorMessage)
        Dim stock = AddRows("SELECT dbo.fn_stock_qty(" & productID & ", " & binID & ") AS bin, dbo.fn_stock_qty(" & productID & ", 1) AS boa")
        ' 24 in the bin, less the 12 moved to reach depot 1's maximum of 12, leaves 12 in each
        ' place.
        Assert.Equal({12D, 12D}, {stock.Field(Of Decimal)("bin"), stock.Field(Of Decimal)("boa")})
    End Sub

    ''' <summary>
    ''' 8 bottles in stock location 3 and 4 in a new bin at depot 3 make the 12 needed for depot 1's
    ''' maximum. Confirming the pick list must take both amounts, so depot 1 ends with 12 rather
    ''' than only the 8 from one stock location.
    ''' </summary>
    <Fact>
    Public Sub APickListTakesAnItemFromEveryStockLocationOfTheDepotWhereItsStockLies()
        ' 8 in Unit Main and 4 in a bin at Unit, and a BoA stock target of 12: all 12 are suggested and moved.
        Dim binID As Integer = RENNONOR.DataLayer.StockLocation.Save(3, Nothing, "PurchasingTests Bin").ReturnValue
        Dim productID = AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " INSERT INTO dbo.stocktarget (locationid, productid, minqty, maxqty) SELECT 1, productid, 6, 12 FROM p RETURNING productid").Field(Of Integer)("productid")
        Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productID, StockLocationID:=3, StockQty:=8D, StockTypeID:=1).Success)
        Assert.True(RENNONOR.DataLayer.Movement_StockAdd.Execute(ProductID:=productID, StockLocationID:=binID, StockQty:=4D, StockTypeID:=1).Success)

        ' The pick list is saved for depot 3 and confirmed in one expression, using the ID that
        ' Save returns.
        Dim confirmed = RENNONOR.DataLayer.PickList_Confirm.Execute(RENNONOR.DataLayer.PickList.Save(3, Nothing, True, 1, 1, Nothing).ReturnValue)
        Assert.True(confirmed.Success, confirmed.ExtendedErrorMessage)
        Assert.Equal(12D, AddRows("SELECT dbo.fn_stock_qty(" & productID & ", 1) AS boa").Field(Of Decimal)("boa"))
    End Sub

    ''' <summary>
    ''' The Sage reference is "S" followed by the supplier ID padded with zeros to 7 digits:
    ''' supplier 42 gives "S0000042".
    ''' </summary>
    <Fact>
    Public Sub ASuppliersSageRefIsTheAccountTheSageExportSends()
        Dim supplierID = AddSupplierAndOrder(1).Field(Of Integer)("supplierid")

        Assert.Equal("S" & supplierID.ToString("0000000"), RENNONOR.DataLayer.Supplier.Get(supplierID).GetSingleValue(Of String)(Silos.Supplier.Fields.SAGEREF))
    End Sub

    ''' <summary>
    ''' Three items are listed and only the first is counted. The item count must still be 3.
    ''' </summary>
    <Fact>
    Public Sub AStockTakesItemsTabCountsEveryItemItLists()
        ' A new stock take lists what is to be counted: the Stocktake Items tab counts those rows, counted or not.
        Dim stockTakeID = AddRows("WITH t AS (INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 2) RETURNING stocktakeid)" &
            " INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, expecteditemqty, actualitemqty) SELECT t.stocktakeid, 3, q.e, q.a FROM t, (VALUES (6, 6), (12, NULL), (24, NULL)) q (e, a) RETURNING stocktakeid").Field(Of Integer)("stocktakeid")

        Assert.Equal(CType(3, Integer?), RENNONOR.DataLayer.StockTake.Get(stockTakeID).GetSingleValue(Of Integer?)(Silos.StockTake.Fields.STOCKTAKEITEMCOUNT))
    End Sub

    ''' <summary>
    ''' 12 bottles are held under rotation PT-R1 in stock location 3. Scrapping 2 must take them
    ''' from that holding, so 12 − 2 = 10 remain there.
    ''' </summary>
    <Fact>
    Public Sub ScrappingStockHeldUnderARotationNoTakesItFromThatHolding()
        ' 12 duty paid made so from bond, held under its rotation no. as Manage Stock lists it.
        Dim productID = AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " SELECT productid, dbo.fn_movement_add(29, productid, 3, 1, 12, NULL, 'PT-R1') FROM p").Field(Of Integer)("productid")

        ' The product, stock location 3 and 2 bottles are passed. No rotation number is passed, so
        ' the scrap has to find the rotated holding itself.
        Dim scrapped = RENNONOR.DataLayer.Movement_StockScrap.Execute(Nothing, Nothing, productID, 3, 2D, 1)
        Assert.True(scrapped.Success, scrapped.ExtendedErrorMessage)
        Assert.Equal(10D, AddRows("SELECT dbo.fn_stock_qty(" & productID & ", 3) AS qty").Field(Of Decimal)("qty"))
    End Sub

    ''' <summary>
    ''' A correction to a counted 10 must set the 12-bottle PT-R1 holding to 10, rather than adding
    ''' a second holding beside it.
    ''' </summary>
    <Fact>
    Public Sub ACorrectionSetsStockHeldUnderARotationNoToTheCountedQty()
        Dim productID = AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)" &
            " SELECT productid, dbo.fn_movement_add(29, productid, 3, 1, 12, NULL, 'PT-R1') FROM p").Field(Of Integer)("productid")

        Dim corrected = RENNONOR.DataLayer.Movement_StockCorrection.Execute(10D, Nothing, Nothing, productID, 3)
        Assert.True(corrected.Success, corrected.ExtendedErrorMessage)
        Assert.Equal(10D, AddRows("SELECT dbo.fn_stock_qty(" & productID & ", 3) AS qty").Field(Of Decimal)("qty"))
    End Sub

    <Fact>
    Public Sub AStockTakeCorrectsStockHeldUnderARotationNoInThatHolding()
        ' 12 held under PT-R1 in Unit Main, counted 10 in a stock take of Unit: one holding of 10 is left.
        Dim stockTakeID = AddRows("WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " t AS (INSERT INTO dbo.stocktake (locationid, stocktaketypeid) VALUES (3, 1) RETURNING stocktakeid)" &
            " INSERT INTO dbo.stocktakeitem (stocktakeid, locationid, productid, stocklocationid, actualitemqty) SELECT t.stocktakeid, 3, p.productid, 3, 10 FROM t, p" &
            " WHERE dbo.fn_movement_add(29, p.productid, 3, 1, 12, NULL, 'PT-R1') > 0 RETURNING stocktakeid").Field(Of Integer)("stocktakeid")

        ' Confirming the stock take applies its count of 10 to the stock.
        Dim confirmed = RENNONOR.DataLayer.StockTake_Confirm.Execute(stockTakeID)
        Assert.True(confirmed.Success, confirmed.ExtendedErrorMessage)
        ' The holdings of the item's product that are not zero are joined as "rotation quantity".
        ' A single "PT-R1 10" means the count corrected the rotated holding and left no other
        ' non-zero holding beside it.
        Assert.Equal("PT-R1 10", AddRows("SELECT string_agg(concat_ws(' ', c.rotationno, c.stockqty::int), ', ') AS holdings FROM dbo.currentstock c" &
            " JOIN dbo.stocktakeitem i ON i.productid = c.productid WHERE i.stocktakeid = " & stockTakeID & " AND c.stockqty <> 0").Field(Of String)("holdings"))
    End Sub

    ''' <summary>
    ''' 12 bottles are delivered and a return of 20 is then checked. The warning call must fail and
    ''' its message must contain "only 12.00 was delivered", because the screen shows the warning
    ''' only from a failed result.
    ''' </summary>
    <Fact>
    Public Sub ReturningMoreThanWasDeliveredWarnsBeforeTheReturnIsConfirmed()
        Dim order = AddSupplierAndOrder(4)
        Dim lineID = AddRows("SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid")).Field(Of Integer)("purchaseorderlineid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)

        ' Return Stock shows the warning only from a failed (validation) result, before asking to confirm.
        Dim warning = RENNONOR.DataLayer.Movement_PurchaseStockReturn_Warning.Execute(lineID, 20D, Nothing)
        Assert.False(warning.Success)
        Assert.Contains("only 12.00 was delivered", warning.ErrorMessage)
    End Sub

    ''' <summary>
    ''' After both totals are recalculated, the order's 12 bottles delivered at 10.00 are 120.00
    ''' received. It is matched with an invoice of 100.00, so the GRNI value must be 120 − 100 =
    ''' 20.00.
    ''' </summary>
    <Fact>
    Public Sub GRNIAnalysisValuesTheGoodsReceivedLessWhatTheOrdersInvoicesCover()
        ' 12 delivered at 10.00 a bottle (120.00), matched with an invoice of 100.00: 20.00 received and not invoiced
        Dim order = AddSupplierAndOrder(4)
        Dim supplierID = order.Field(Of Integer)("supplierid"), orderID = order.Field(Of Integer)("purchaseorderid")
        Dim lineID = AddRows("SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & orderID).Field(Of Integer)("purchaseorderlineid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)
        ' The totals are recalculated after the delivery, so the order carries the 120.00 that the
        ' match and the GRNI value are built on.
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(orderID).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID).Success)
        Dim invoice = RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "PT-INV-GRNI", Nothing, supplierID, 100D, 120D, 20D)
        Assert.True(RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(CInt(invoice.ReturnValue), orderID).Success)

        ' The analysis is filtered by the new supplier, and Single requires that exactly one order
        ' is listed for it.
        Assert.Equal(20D, RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.Get(Nothing, supplierID, Nothing).Data.AsEnumerable.Single().Field(Of Decimal)(Silos.PurchaseOrder_GRNIAnalysisList.Fields.GRNIVALUE))
    End Sub

    ''' <summary>
    ''' A delivery order line of 1234.50 must come back as the order's delivery total, 1234.50.
    ''' </summary>
    <Fact>
    Public Sub APurchaseOrdersDeliveryTotalIsAnAmount()
        ' The printed order's delivery TOTAL takes the amount format, as the Delivery Price above it
        Dim orderID = AddSupplierAndOrder(1).Field(Of Integer)("purchaseorderid")
        ' Only the amount and the order ID are passed. Every other field of the line is left
        ' empty.
        Assert.True(RENNONOR.DataLayer.DeliveryOrderLine.Save(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1234.5D, Nothing, Nothing, Nothing, orderID, Nothing, Nothing, Nothing, Nothing).Success)

        Assert.Equal(Of Decimal?)(1234.5D, RENNONOR.DataLayer.PurchaseOrder.Get(orderID).GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.TOTALDELIVERYORDERLINE))
    End Sub

    ''' <summary>
    ''' A 120.00 order matched with a 120.00 invoice is fully allocated. Deleting the invoice must
    ''' leave all 120.00 of the order unallocated again.
    ''' </summary>
    <Fact>
    Public Sub DeletingAMatchedSupplierInvoiceLeavesItsOrderUnallocatedAgain()
        Dim order = AddSupplierAndOrder(4)
        Dim supplierID = order.Field(Of Integer)("supplierid"), orderID = order.Field(Of Integer)("purchaseorderid")
        Assert.True(RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(orderID).Success AndAlso RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(orderID).Success)
        Dim invoice = RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, "PT-INV-DEL", Nothing, supplierID, 120D, 144D, 24D)
        Assert.True(RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(CInt(invoice.ReturnValue), orderID).Success)

        ' The invoice is deleted while it is still matched, so the delete must also undo the
        ' allocation.
        Dim deleted = RENNONOR.DataLayer.SupplierInvoice.Delete(CInt(invoice.ReturnValue))
        Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
        Assert.Equal(120D, RENNONOR.DataLayer.PurchaseOrder_Unallocated.Get(supplierID).Data.AsEnumerable.Single().Field(Of Decimal)(Silos.PurchaseOrder_Unallocated.Fields.TOTALUNALLOCATEDAMT))
    End Sub

    ''' <summary>
    ''' 12 bottles are delivered at 10.00. A second order of 12 at 120 / 6 = 20.00 a bottle is
    ''' checked in entirely as not delivered. The average cost must stay 10.00. Counting the second
    ''' order would give (12 × 10 + 12 × 20) / 24 = 15.00.
    ''' </summary>
    <Fact>
    Public Sub AQuantityNotDeliveredDoesNotWeighOnTheProductsAverageCost()
        ' 12 delivered at 10.00 a bottle; a second order of 12 at 20.00 is checked in as not delivered.
        Dim order = AddSupplierAndOrder(4)
        Dim productID = order.Field(Of Integer)("productid")
        ' The second order is inserted directly, with status 4, delivering to depot 3. The batch
        ' returns both line IDs: the new line as notdelivered, and the first order's line, found
        ' by a subquery, as delivered.
        Dim lines = AddRows("WITH o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) VALUES (" & order.Field(Of Integer)("supplierid") & ", 3, 1, 1, 4) RETURNING purchaseorderid, supplierid)," &
            " l AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice) SELECT purchaseorderid, supplierid, " & productID & ", 1, 12, 6, 120 FROM o RETURNING purchaseorderlineid)" &
            " SELECT l.purchaseorderlineid AS notdelivered, (SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid") & ") AS delivered FROM l")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lines.Field(Of Integer)("delivered"), DeliveryStockLocationID:=3).Success)
        ' A delivery quantity of 0 with 12 not delivered checks the line in without adding any
        ' stock.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=0D, NonDeliveryQty:=12D, PurchaseOrderLineID:=lines.Field(Of Integer)("notdelivered"), DeliveryStockLocationID:=3).Success)

        ' False is passed as the second argument, and the stored cost is then read straight from
        ' the product table.
        Dim calculated = RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(productID, False)
        Assert.True(calculated.Success, calculated.ExtendedErrorMessage)
        Assert.Equal(10D, AddRows("SELECT itemcostprice FROM dbo.product WHERE productid = " & productID).Field(Of Decimal)("itemcostprice"))
    End Sub

    ''' <summary>
    ''' The order is switched to currency 2 at 1.15 to the pound, and its batch price to 69.00 for
    ''' 6, which is 11.50 a bottle. The stored cost must be 11.50 / 1.15 = 10.00 in pounds.
    ''' </summary>
    <Fact>
    Public Sub StockBoughtInEurosCostsItsPriceInPoundsAtTheOrdersExchangeRate()
        ' 12 delivered at EUR 11.50 a bottle on an order at 1.15 euros to the pound: GBP 10.00 a bottle
        Dim order = AddSupplierAndOrder(4)
        Dim productID = order.Field(Of Integer)("productid")
        ' Two UPDATEs in one batch. Only the second returns a row, the line ID that the delivery
        ' below needs.
        Dim lineID = AddRows("UPDATE dbo.purchaseorder SET currencyid = 2, exchangerate = 1.15 WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid") & ";" &
            " UPDATE dbo.purchaseorderline SET batchprice = 69 WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid") & " RETURNING purchaseorderlineid").Field(Of Integer)("purchaseorderlineid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)

        Assert.True(RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(productID, False).Success)
        Assert.Equal(10D, AddRows("SELECT itemcostprice FROM dbo.product WHERE productid = " & productID).Field(Of Decimal)("itemcostprice"))
    End Sub

    <Fact>
    Public Sub AnAgencyClientsBondedStockIsListedUnderQUAVIRAAgenciesInTheClientStockOverview()
        ' An agency client's order sold from the Agencies depot, its stock held in bond at Inv
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive, iswwagency) VALUES ('PurchasingTests Agency Client', 3, true, true) RETURNING clientid)," &
            " o AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 6, 4, 127 FROM c RETURNING salesorderid)," &
            " l AS (INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, dispatchedqty, itemprice, batchsize, dispatchrotationno) SELECT o.salesorderid, p.productid, 1, 6, 6, 10, 6, 'PT-AGY1' FROM o, p RETURNING salesorderlineid)" &
            " SELECT c.clientid, dbo.fn_movement_add(25, p.productid, 4, 5, 6, c.clientid, 'PT-AGY1', p_salesorderlineid => l.salesorderlineid) FROM p, c, l")
        Dim clientID = rows.Field(Of Integer)("clientid")
        ' The summary is rebuilt so that the new holding is listed.
        Assert.True(RENNONOR.DataLayer.BondedStockSaleSummary_Populate.Execute().Success)

        ' The same client must appear with the agency filter and not with the non-agency filter,
        ' so its holding is listed only under agencies.
        Assert.Equal(1, RENNONOR.DataLayer.BondedStockSaleSummary_List.Get(ClientID:=clientID, IsWWAgency:=True).Data.Rows.Count)
        Assert.Equal(0, RENNONOR.DataLayer.BondedStockSaleSummary_List.Get(ClientID:=clientID, IsNotWWAgency:=True).Data.Rows.Count)
    End Sub

    ''' <summary>A client's holding of 6 in bond at Inv, sold at the given price a bottle from a purchase line of 6 at 60.00 a case.</summary>
    Private Shared Function AddClientHoldingFromAPurchaseLine(itemPrice As Integer) As DataRow
        ' The purchase line is 6 bottles at 60.00 for a case of 6. The sales line sells the same 6
        ' at itemPrice a bottle, and the movement of the holding is tied to both lines through
        ' named parameters. The returned row carries the client, both orders and both lines.
        Return AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)," &
            " pl AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 6, 6, 60 FROM o, p RETURNING purchaseorderid, purchaseorderlineid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " so AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 6, 127, 127 FROM c RETURNING salesorderid)," &
            " l AS (INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, dispatchedqty, itemprice, batchsize, dispatchrotationno, relatedpurchaseorderlineid) SELECT so.salesorderid, p.productid, 1, 6, 6, " & itemPrice & ", 6, 'PT-BPN1', pl.purchaseorderlineid FROM so, p, pl RETURNING salesorderid, salesorderlineid)" &
            " SELECT c.clientid, l.salesorderid, l.salesorderlineid, pl.purchaseorderid, pl.purchaseorderlineid," &
            " dbo.fn_movement_add(25, p.productid, 4, 5, 6, c.clientid, 'PT-BPN1', p_salesorderlineid => l.salesorderlineid, p_purchaseorderlineid => pl.purchaseorderlineid) FROM p, c, l, pl")
    End Function

    ''' <summary>
    ''' The holding is tied to both a sales line and a purchase line. A client pick list of type 6
    ''' must name both on its item, as "SO" order "/" line and "PO" order "/" line.
    ''' </summary>
    <Fact>
    Public Sub ABondedPickListNamesTheSalesAndPurchaseOrderOfEachClientHolding()
        Dim rows = AddClientHoldingFromAPurchaseLine(10)
        ' A lambda that reads an Integer column of the setup row by its name, so the expected
        ' texts below stay short.
        Dim value = Function(name As String) rows.Field(Of Integer)(name)
        ' The pick list is saved for the client at depot 127 with no items given. The item list
        ' read below comes from the client's holdings.
        Dim pickListID = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 6, value("clientid"), 127, Nothing, Nothing, Nothing).ReturnValue

        Dim item = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=pickListID).Data.Rows(0)
        Assert.Equal("SO" & value("salesorderid") & "/" & value("salesorderlineid"), item.Field(Of String)(Silos.BondedPickListItem_List.Fields.SALESORDERLINENOTEXT))
        Assert.Equal("PO" & value("purchaseorderid") & "/" & value("purchaseorderlineid"), item.Field(Of String)(Silos.BondedPickListItem_List.Fields.PURCHASEORDERLINENOTEXT))
    End Sub

    ''' <summary>
    ''' The holding was sold at 15.00 a bottle from a purchase line of 60.00 a case. A type-7 pick
    ''' list must price its case at 15 × 6 = 90.00, the sale price, not the 60.00 the case cost.
    ''' </summary>
    <Fact>
    Public Sub ABondedPickListPricesAClientHoldingsCaseAtItsSalePrice()
        ' sold at 15.00 a bottle from a purchase line costing 60.00 a case of 6
        Dim rows = AddClientHoldingFromAPurchaseLine(15)
        Dim pickListID = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 7, rows.Field(Of Integer)("clientid"), 127, Nothing, Nothing, Nothing).ReturnValue

        Dim item = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=pickListID).Data.Rows(0)
        ' One holding gives one item, so Rows(0) is that item.
        Assert.Equal(90D, item.Field(Of Decimal)(Silos.BondedPickListItem_List.Fields.BATCHPRICE))
    End Sub

    ''' <summary>
    ''' The 6 bottles are held under PT-SMH1 and tied to both the sales order and the sales line. 2
    ''' are redeemed through a type-7 pick list. Every row of the holding's history must name the
    ''' sales order and line, including the rows the pick list's moves added.
    ''' </summary>
    <Fact>
    Public Sub AHoldingsStockMovementHistoryNamesItsSalesOrderOnThePickListsMoves()
        ' 6 held in bond from a sale; 2 of them redeemed (CBS Bonded Redemption)
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " so AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 6, 127, 127 FROM c RETURNING salesorderid)," &
            " l AS (INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, dispatchedqty, itemprice, batchsize, dispatchrotationno) SELECT so.salesorderid, p.productid, 1, 6, 6, 10, 6, 'PT-SMH1' FROM so, p RETURNING salesorderid, salesorderlineid)" &
            " SELECT p.productid, c.clientid, l.salesorderid, l.salesorderlineid, dbo.fn_movement_add(25, p.productid, 4, 5, 6, c.clientid, 'PT-SMH1', p_salesorderid => l.salesorderid, p_salesorderlineid => l.salesorderlineid) FROM p, c, l")
        Dim value = Function(name As String) rows.Field(Of Integer)(name)
        Dim pickListID = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 7, value("clientid"), 127, Nothing, Nothing, Nothing).ReturnValue
        ' The item is for 2 bottles from stock location 4 under PT-SMH1, tied to the sales line
        ' but not to any purchase line.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(2D, pickListID, Nothing, Nothing, "PT-SMH1", 4, Nothing, value("productid"), Nothing, value("salesorderlineid"), Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        Assert.True(RENNONOR.DataLayer.BondedPickList_ClientBondedRedemption.Execute(pickListID).Success)

        Dim history = RENNONOR.DataLayer.BondedStockSaleDetails.Get(value("clientid"), Nothing, value("salesorderlineid")).Data.AsEnumerable
        ' Assert.All checks every history row, so a single move that lacks the sales order text
        ' fails the test.
        Assert.All(history, Sub(r) Assert.Equal("SO" & value("salesorderid") & "/" & value("salesorderlineid"), r.Field(Of String)(Silos.BondedStockSaleDetails.Fields.SALESORDERLINENOTEXT)))
    End Sub

    <Fact>
    Public Sub AHoldingsDutyOnlySalesListOnlyTheDutyPaidOnThatHolding()
        ' A client holds two wines bought in bond (each from its own purchase line); one CBS Duty Payment pays the duty on both
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine A', true, 1), ('PurchasingTests Wine B', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)," &
            " pl AS (INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 6, 6, 60 FROM o, p RETURNING productid, purchaseorderlineid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)," &
            " so AS (INSERT INTO dbo.salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salelocationid, dispatchlocationid) SELECT clientid, 3, 3, 6, 127, 127 FROM c RETURNING salesorderid, clientid)" &
            " INSERT INTO dbo.salesorderline (salesorderid, productid, producttypeid, itemqty, dispatchedqty, itemprice, batchsize, dispatchrotationno, relatedpurchaseorderlineid)" &
            " SELECT so.salesorderid, pl.productid, 1, 6, 6, 10, 6, 'PT-DOS1', pl.purchaseorderlineid FROM so, pl" &
            " RETURNING salesorderlineid, productid, relatedpurchaseorderlineid, (SELECT clientid FROM c) AS clientid").Table.Rows
        ' One type-6 pick list is saved for the client, who is the same on both rows.
        Dim pickListID = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 6, rows(0).Field(Of Integer)("clientid"), 127, Nothing, Nothing, Nothing).ReturnValue
        For Each line As DataRow In rows
            ' Each wine gets its own holding of 6 under PT-DOS1, tied to its own sales line. A
            ' pick-list item for all 6 is then saved against both its purchase and sales lines.
            AddRows("SELECT dbo.fn_movement_add(25, " & line.Field(Of Integer)("productid") & ", 4, 5, 6, " & line.Field(Of Integer)("clientid") & ", 'PT-DOS1', p_salesorderlineid => " & line.Field(Of Integer)("salesorderlineid") & ")")
            Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(6D, pickListID, Nothing, Nothing, "PT-DOS1", 4, Nothing, line.Field(Of Integer)("productid"), line.Field(Of Integer)("relatedpurchaseorderlineid"), line.Field(Of Integer)("salesorderlineid"), Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        Next
        ' One duty-only sale processes both items at once. The duty details for the first sales
        ' line must then list only the first wine's product, even though the duty on the second
        ' was paid in the same run.
        Dim processed = RENNONOR.DataLayer.BondedPickList_ClientDutyOnlySale.Execute(pickListID)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        Dim duty = RENNONOR.DataLayer.BondedStockSaleDutyDetails.Get(rows(0).Field(Of Integer)("salesorderlineid")).Data.Rows
        ' The product IDs are compared as an array, so an extra row for the second wine, or a
        ' missing row, fails the test.
        Assert.Equal({rows(0).Field(Of Integer)("productid")}, duty.Cast(Of DataRow).Select(Function(r) r.Field(Of Integer)(Silos.BondedStockSaleDutyDetails.Fields.PRODUCTID)).ToArray())
    End Sub

    ''' <summary>
    ''' 6 bottles of 0.75 l at 12 % are held by a new client. A CBS Duty Payment charges 6 × 2.59 =
    ''' 15.54 of duty. Both the client's unallocated invoice balance and the created sales order's
    ''' client balance must be 15.54.
    ''' </summary>
    <Fact>
    Public Sub TheDutyOnlySaleOfACBSDutyPaymentIsInvoicedToTheClient()
        ' 6 bottles (0.75 l at 12 %) held in bond by a new client; the CBS Duty Payment charges 6 x 2.59 duty
        Dim rows = AddRows(
            "WITH p AS (INSERT INTO dbo.product (productname, isactive, producttypeid, productvolume, productstrength) VALUES ('PurchasingTests Wine', true, 1, 0.75, 0.12) RETURNING productid)," &
            " c AS (INSERT INTO dbo.client (clientname, clienttypeid, isactive) VALUES ('PurchasingTests Client', 3, true) RETURNING clientid)" &
            " SELECT p.productid, c.clientid, dbo.fn_movement_add(25, p.productid, 4, 5, 6, c.clientid, 'PT-DOI1') FROM p, c")
        ' A new client starts with no balance, so everything on it afterwards comes from this
        ' duty-only sale.
        Dim clientID = rows.Field(Of Integer)("clientid")
        Dim pickListID = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 6, clientID, 127, Nothing, Nothing, Nothing).ReturnValue
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(6D, pickListID, Nothing, Nothing, "PT-DOI1", 4, Nothing, rows.Field(Of Integer)("productid"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        Dim processed = RENNONOR.DataLayer.BondedPickList_ClientDutyOnlySale.Execute(pickListID)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        Assert.Equal(CType(15.54D, Decimal?), RENNONOR.DataLayer.ClientReceipt_Balance.Get(clientID).GetSingleValue(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.UNALLOCATEDINVOICEAMT))
        ' ReturnValue of the processing call is the ID of the sales order the duty-only sale
        ' created. That order is read back for its client balance.
        Assert.Equal(CType(15.54D, Decimal?), RENNONOR.DataLayer.SalesOrder.Get(processed.ReturnValue).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CLIENTBALANCE))
    End Sub

    ''' <summary>A client's holding of 6 made duty paid by a confirmed CBS Duty Payment; returns the client and the duty payment.</summary>
    Private Shared Function AddConfirmedClientDutyPayment() As (ClientID As Integer, DutyPayment As Integer)
        ' A helper for the redemption tests. It makes the holding duty paid through a confirmed
        ' type-6 pick list and returns the client and that pick list's ID.
        Dim rows = AddClientHoldingFromAPurchaseLine(10)
        Dim clientID = rows.Field(Of Integer)("clientid")
        Dim dutyPayment = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 6, clientID, 127, Nothing, Nothing, Nothing).ReturnValue
        ' The product is read from the pick list's item list, which lists the client's holding,
        ' rather than from the setup row, which does not return it.
        Dim productID = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=dutyPayment).Data.Rows(0).Field(Of Integer)(Silos.BondedPickListItem_List.Fields.PRODUCTID)
        ' The item takes all 6 bottles from stock location 4 under PT-BPN1, tied to both the
        ' purchase line and the sales line of the holding.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(6D, dutyPayment, Nothing, Nothing, "PT-BPN1", 4, Nothing, productID, rows.Field(Of Integer)("purchaseorderlineid"), rows.Field(Of Integer)("salesorderlineid"), Nothing, Nothing, Nothing, Nothing, Nothing).Success)
        Assert.True(RENNONOR.DataLayer.BondedPickList_ClientDutyOnlySale.Execute(dutyPayment).Success)
        Return (clientID, dutyPayment)
    End Function

    ''' <summary>
    ''' A type-8 pick list saved with the duty payment's ID as its last argument must offer exactly
    ''' the 6 bottles the payment made duty paid. The one non-zero item must show 6 picked and 6
    ''' available, read as "6|6".
    ''' </summary>
    <Fact>
    Public Sub ARedemptionPickListAddedForADutyPaymentTakesTheStockItMadeDutyPaid()
        ' a client's holding of 6 made duty paid by a CBS Duty Payment; Add Redemption makes a CBS Duty Paid Redemption related to it
        Dim added = AddConfirmedClientDutyPayment()
        Dim clientID = added.ClientID, dutyPayment = added.DutyPayment

        Dim redemption = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 8, clientID, 127, Nothing, Nothing, dutyPayment).ReturnValue
        ' IsNotZero leaves out items with nothing on them, so only the duty-paid holding is
        ' compared.
        Dim items = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=redemption, IsNotZero:=True).Data.AsEnumerable
        Assert.Equal({"6|6"}, items.Select(Function(r) CInt(r.Field(Of Decimal?)(Silos.BondedPickListItem_List.Fields.ACTUALITEMQTY)) & "|" & CInt(r.Field(Of Decimal)(Silos.BondedPickListItem_List.Fields.AVAILABLEPICKQTY))).ToArray())
    End Sub

    ''' <summary>
    ''' Before any redemption is saved, the duty payment has no related pick list. Once the
    ''' redemption is saved against it, both the payment and the redemption must report a related
    ''' pick list. The screen greys Add Redemption on that flag.
    ''' </summary>
    <Fact>
    Public Sub AConfirmedDutyPaymentOffersAddRedemptionOnlyUntilItsRedemptionIsSaved()
        ' Bonded Pick List Details greys Add Redemption when HASRELATEDBONDEDPICKLIST is true
        Dim added = AddConfirmedClientDutyPayment()
        Dim clientID = added.ClientID, dutyPayment = added.DutyPayment
        ' A lambda that reads the related-pick-list flag of any pick list by its ID, so that both
        ' ends of the link can be checked.
        Dim hasRelated = Function(id As Integer) RENNONOR.DataLayer.BondedPickList.Get(id).GetSingleValue(Of Boolean)(Silos.BondedPickList.Fields.HASRELATEDBONDEDPICKLIST)
        Assert.False(hasRelated(dutyPayment))

        Dim redemption = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 8, clientID, 127, Nothing, Nothing, dutyPayment).ReturnValue
        Assert.True(hasRelated(dutyPayment))
        Assert.True(hasRelated(redemption))
    End Sub

    ''' <summary>
    ''' The product has a supplier price on the supplier's quote, and a stock target at depot 3.
    ''' Filtering the stock targets by that supplier must list the product's target, which can only
    ''' be linked to the supplier through the price.
    ''' </summary>
    <Fact>
    Public Sub TheStockTargetsSupplierFilterFindsTheTargetsOfTheProductsSupplier()
        Dim rows = AddSupplierAndOrder(1)
        Dim supplierID = rows.Field(Of Integer)("supplierid"), productID = rows.Field(Of Integer)("productid")
        ' Without this price the product has no link to the supplier, and the supplier filter
        ' below would have nothing to match.
        Assert.True(RENNONOR.DataLayer.SupplierPrice.Save(90D, 6, productID, Nothing, rows.Field(Of Integer)("supplierquoteid")).Success)
        Dim saved = RENNONOR.DataLayer.StockTarget.Save(Nothing, 3, 24D, 6D, productID, Nothing, False, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        ' Only the last argument, the supplier, is given to the target list.
        Dim targets = RENNONOR.DataLayer.StockTarget_List.Get(Nothing, Nothing, Nothing, Nothing, Nothing, supplierID).Data
        Assert.Contains(targets.AsEnumerable, Function(r) r.Field(Of Integer?)(Silos.StockTarget_List.Fields.PRODUCTID) = productID)
    End Sub

    ''' <summary>
    ''' At depot 2 there are 4 bottles added without a client and 20 added for a client. The
    ''' target's stock must be 4, not 24, and its traffic light must be 3.
    ''' </summary>
    <Fact>
    Public Sub AStockTargetsStockIsOurStockAtTheDepotNotAClientsBrokingStockThere()
        Dim productID = AddRows("INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid").Field(Of Integer)("productid")
        Dim clientID = AddRows("INSERT INTO dbo.client (clientname) VALUES ('PurchasingTests Client') RETURNING clientid").Field(Of Integer)("clientid")
        ' Both movements run in one SELECT. The second differs only in its fourth value, its
        ' quantity of 20 and the client ID.
        AddRows("SELECT dbo.fn_movement_add(1, " & productID & ", 2, 1, 4), dbo.fn_movement_add(1, " & productID & ", 2, 2, 20, " & clientID & ")")
        Assert.True(RENNONOR.DataLayer.StockTarget.Save(Nothing, 2, 24D, 6D, productID, Nothing, False, Nothing).Success)

        Dim target = RENNONOR.DataLayer.StockTarget_List.Get(ProductID:=productID).Data.Rows(0)
        ' Quantity and traffic light are joined into one string so that one assert checks both.
        ' CInt turns the Decimal 4 into "4".
        Assert.Equal("4|3", CInt(target.Field(Of Decimal)(Silos.StockTarget_List.Fields.STOCKQTY)) & "|" & target.Field(Of Integer)(Silos.StockTarget_List.Fields.TRAFFICLIGHTID))
    End Sub

    ''' <summary>
    ''' The same stock as in the list test, read through the target editor. It must show 4, the
    ''' stock held without a client.
    ''' </summary>
    <Fact>
    Public Sub AStockTargetsEditorShowsOurStockAtTheDepotNotAClientsBrokingStockThere()
        Dim productID = AddRows("INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid").Field(Of Integer)("productid")
        Dim clientID = AddRows("INSERT INTO dbo.client (clientname) VALUES ('PurchasingTests Client') RETURNING clientid").Field(Of Integer)("clientid")
        AddRows("SELECT dbo.fn_movement_add(1, " & productID & ", 2, 1, 4), dbo.fn_movement_add(1, " & productID & ", 2, 2, 20, " & clientID & ")")
        Dim saved = RENNONOR.DataLayer.StockTarget.Save(Nothing, 2, 24D, 6D, productID, Nothing, False, Nothing)

        ' The target's ID comes back as ReturnValue from the save above, and GetSingleValue reads
        ' its one row.
        Assert.Equal(4, CInt(RENNONOR.DataLayer.StockTarget.Get(saved.ReturnValue).GetSingleValue(Of Decimal?)(Silos.StockTarget.Fields.STOCKQTY)))
    End Sub

    ''' <summary>
    ''' An inactive product with 6 bottles of stock at depot 2 must appear in the duty-paid depot
    ''' stock list without a filter, and must be left out when IsActive is set.
    ''' </summary>
    <Fact>
    Public Sub DepotStockActiveOnlyLeavesOutAProductNoLongerActive()
        Dim productID = AddRows("INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', false, 1) RETURNING productid").Field(Of Integer)("productid")
        AddRows("SELECT dbo.fn_movement_add(1, " & productID & ", 2, 1, 6)")

        Assert.Equal(1, RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.Get(ProductID:=productID).Data.Rows.Count)
        Assert.Equal(0, RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.Get(IsActive:=True, ProductID:=productID).Data.Rows.Count)
    End Sub

    ''' <summary>
    ''' 12 bottles are delivered in bond. 5 are duty paid and 3 of them redeemed to depot 3. The
    ''' redemption total over the product's summary rows must be 3, not the 5 made duty paid.
    ''' </summary>
    <Fact>
    Public Sub DutyPaidRedemptionsCountOnlyTheDutyPaidStockTakenOutOfBond()
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid) SELECT supplierid, 127, 3, 1, 4 FROM s RETURNING purchaseorderid, supplierid)" &
            " INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 12, 6, 60, 'PT-DPR2' FROM o, p RETURNING purchaseorderlineid, productid")
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), productID = rows.Field(Of Integer)("productid")
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID).Success)
        ' 5 duty paid in bond (BS Duty Payment), then 3 of them taken out of bond to depot 3 (BS Duty Paid Redemption)
        For Each pickListType In {2, 4}
            Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, pickListType, Nothing, 127, If(pickListType = 4, 3, CType(Nothing, Integer?)), Nothing, Nothing).ReturnValue
            ' The item is 5 bottles for the duty payment and 3 for the redemption. Only the
            ' redemption is given the 3 in the fourteenth argument, and the same CType keeps the
            ' duty payment's value empty rather than 0.
            Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(If(pickListType = 2, 5D, 3D), pickList, Nothing, Nothing, "PT-DPR2", Nothing, Nothing, productID, lineID, Nothing, Nothing, Nothing, Nothing, If(pickListType = 4, 3, CType(Nothing, Integer?)), Nothing).Success)
            Dim processed = If(pickListType = 2, RENNONOR.DataLayer.BondedPickList_OurDutyOnlyPurchase.Execute(pickList), RENNONOR.DataLayer.BondedPickList_OurDutyPaidRedemption.Execute(pickList))
            Assert.True(processed.Success, processed.ExtendedErrorMessage)
        Next

        Dim overview = RENNONOR.DataLayer.BondedStockPurchaseSummary.Get(ProductID:=productID)
        ' The redemption quantity is summed over every summary row of the product, so a count
        ' split across rows still has to add up to 3.
        Assert.Equal(3D, overview.Data.AsEnumerable.Sum(Function(r) r.Field(Of Decimal)(Silos.BondedStockPurchaseSummary.Fields.DUTYPAIDREDEMPTIONQTY)))
    End Sub

    ''' <summary>12 bottles of a wine bought in bond (rotation PT-BTL) at GBP 10.00 with GBP 12.00 of delivery, delivered to Inv, and a magnum to bottle them into.</summary>
    Private Shared Function AddDeliveredBondedWineAndMagnum() As DataRow
        ' 12 bottles at 60.00 a case of 6 is 10.00 a bottle. The 12.00 of delivery spread over 12
        ' bottles adds 1.00, giving 11.00 a bottle. The magnum is inserted in the same batch, and
        ' its ID is returned through a subquery.
        Dim rows = AddRows(
            "WITH s AS (INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('PurchasingTests Supplier', true, 1) RETURNING supplierid)," &
            " p AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Wine', true, 1) RETURNING productid)," &
            " m AS (INSERT INTO dbo.product (productname, isactive, producttypeid) VALUES ('PurchasingTests Magnum', true, 1) RETURNING productid)," &
            " o AS (INSERT INTO dbo.purchaseorder (supplierid, deliverylocationid, stocktypeid, currencyid, orderstatusid, deliveryexcvat) SELECT supplierid, 127, 3, 1, 4, 12 FROM s RETURNING purchaseorderid, supplierid)" &
            " INSERT INTO dbo.purchaseorderline (purchaseorderid, supplierid, productid, stocktypeid, itemqty, batchsize, batchprice, deliveryrotationno) SELECT o.purchaseorderid, o.supplierid, p.productid, 3, 12, 6, 60, 'PT-BTL' FROM o, p" &
            " RETURNING purchaseorderlineid, productid, (SELECT productid FROM m) AS magnumid")
        ' The delivery is given no stock location, and lands in the bond's own stock. The bottling
        ' tests below rely on this.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=rows.Field(Of Integer)("purchaseorderlineid")).Success)
        Return rows
    End Function

    ''' <summary>
    ''' 6 of the 12 bottles are bottled into 3 magnums through a type-9 pick list. The wine's
    ''' purchase summary must then count 12 − 6 = 6 bottles still as that wine.
    ''' </summary>
    <Fact>
    Public Sub BondedStockBottledIntoAnotherProductIsNoLongerCountedAsTheWineOfItsPurchaseLine()
        Dim rows = AddDeliveredBondedWineAndMagnum()
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), productID = rows.Field(Of Integer)("productid")
        ' 6 of the 12 bottles bottled in bond into 3 magnums (BS Bottling)
        Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 9, Nothing, 127, 127, Nothing, Nothing).ReturnValue
        ' The item takes 6 bottles of the wine under PT-BTL and turns them into 3 of the magnum.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(6D, pickList, Nothing, Nothing, "PT-BTL", Nothing, Nothing, productID, lineID, Nothing, 3D, rows.Field(Of Integer)("magnumid"), Nothing, Nothing, Nothing).Success)
        Dim processed = RENNONOR.DataLayer.BondedPickList_OurBottling.Execute(pickList)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        Dim overview = RENNONOR.DataLayer.BondedStockPurchaseSummary.Get(ProductID:=productID)
        ' The current stock is summed over all the wine's summary rows, so the 6 bottled must be
        ' gone from every one of them.
        Assert.Equal(6D, overview.Data.AsEnumerable.Sum(Function(r) r.Field(Of Decimal)(Silos.BondedStockPurchaseSummary.Fields.CURRENTSTOCKQTY)))
    End Sub

    ''' <summary>
    ''' The item is saved with no item quantity but with 6 as the to-quantity and the magnum as the
    ''' to-product. Processing must bottle the whole 12-bottle holding, leaving 0 of the wine and 6
    ''' magnums in that stock location.
    ''' </summary>
    <Fact>
    Public Sub ABSBottlingItemSavedWithoutAnItemQtyBottlesTheWholeHoldingOfItsRow()
        Dim rows = AddDeliveredBondedWineAndMagnum()
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), productID = rows.Field(Of Integer)("productid"), magnumID = rows.Field(Of Integer)("magnumid")
        ' The item editor gives the holding of the row a To Product and To Item Qty, but no Item Qty: its 12 bottles go into 6 magnums.
        Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 9, Nothing, 127, 127, Nothing, Nothing).ReturnValue
        ' The stock location comes from the pick list's own item row for the wine, as the item
        ' editor fills it. Both the item and the stock check below use it.
        Dim stockLocationID = RENNONOR.DataLayer.BondedPickListItem_List.Get(BondedPickListID:=pickList, ProductID:=productID).GetSingleValue(Of Integer?)(Silos.BondedPickListItem_List.Fields.FROMSTOCKLOCATIONID)
        ' Nothing as the first argument is the missing item quantity. The zeros are given in the
        ' two amount positions.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(Nothing, pickList, Nothing, 0D, "PT-BTL", stockLocationID, 0D, productID, lineID, Nothing, 6D, magnumID, Nothing, Nothing, Nothing).Success)
        Dim processed = RENNONOR.DataLayer.BondedPickList_OurBottling.Execute(pickList)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        ' Both quantities are read in one SELECT from the same stock location, and compared as {0,
        ' 6} below.
        Dim stock = AddRows("SELECT dbo.fn_stock_qty(" & productID & ", " & stockLocationID & ") AS wine, dbo.fn_stock_qty(" & magnumID & ", " & stockLocationID & ") AS magnum")
        Assert.Equal({0D, 6D}, {stock.Field(Of Decimal)("wine"), stock.Field(Of Decimal)("magnum")})
    End Sub

    <Fact>
    Public Sub ABSDutyPaidRedemptionOffersTheDutyPaidDepotsAsToDepot()
        ' Add Bonded Pick List after a BS Duty Payment opens a BS Duty Paid Redemption to depot 3; a BS Transfer goes to a bond.
        Dim ids = Function(typeID As Integer) RENNONOR.DataLayer.Location_ByBondedPickListType.Get(typeID).Data.AsEnumerable.Select(Function(r) r.Field(Of Integer?)(Silos.Location_ByBondedPickListType.Fields.LOCATIONID)).ToList
        Assert.Contains(3, ids(4))
        Assert.DoesNotContain(127, ids(4))
        Assert.Contains(127, ids(1))
    End Sub

    <Fact>
    Public Sub ABSDutyPaidRedemptionTakesAToDepot()
        ' Add Bonded Stock Pick List locks To Depot for a pick list type without a to depot; a BS Duty Paid Redemption goes to a duty paid depot.
        Dim type = RENNONOR.DataLayer.BondedPickListType.Get().Data.AsEnumerable.Single(Function(r) r.Field(Of Integer)(Silos.BondedPickListType.Fields.BONDEDPICKLISTTYPEID) = 4)
        Assert.True(type.Field(Of Boolean)(Silos.BondedPickListType.Fields.HASTOLOCATION))
    End Sub

    ''' <summary>An order (AddSupplierAndOrder) of 12 delivered at GBP 10.00 a bottle with GBP 12.00 of delivery on it: GBP 11.00 a bottle.</summary>
    Private Shared Function AddDeliveredOrderWithDelivery() As DataRow
        ' A status-4 order of 12 at 10.00 a bottle, with 12.00 of delivery added below, is
        ' delivered into stock location 3. That makes 11.00 a bottle in full.
        Dim order = AddSupplierAndOrder(4)
        ' The RETURNING clause is a subquery with no column name, so the line ID is read by column
        ' index 0 rather than by name.
        Dim lineID = AddRows("UPDATE dbo.purchaseorder SET deliveryexcvat = 12 WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid") &
            " RETURNING (SELECT purchaseorderlineid FROM dbo.purchaseorderline WHERE purchaseorderid = " & order.Field(Of Integer)("purchaseorderid") & ")").Field(Of Integer)(0)
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(DeliveryQty:=12D, PurchaseOrderLineID:=lineID, DeliveryStockLocationID:=3).Success)
        Return order
    End Function

    ''' <summary>
    ''' 2 of the 12 bottles are returned, leaving 10 kept. The cost row must weigh the kept 10: a
    ''' full cost of 11.00, a cost weighting of 11 × 10 = 110 and a delivery weighting of 1.00 × 10
    ''' = 10. It must also carry the date and time of the delivery movement.
    ''' </summary>
    <Fact>
    Public Sub TheACPCalculationWeighsEachLinesFullCostAndDeliveryCostByItsQuantity()
        Dim order = AddDeliveredOrderWithDelivery()
        ' 2 of the 12 returned after the delivery: the row weighs the 10 kept and shows when they were delivered
        Dim delivery = AddRows("SELECT purchaseorderlineid, movementdatetime FROM dbo.movement WHERE movementtypeid = 8 AND purchaseorderid = " & order.Field(Of Integer)("purchaseorderid"))
        ' The 2 bottles are returned from stock location 3 against the order's line.
        Assert.True(RENNONOR.DataLayer.Movement_PurchaseStockReturn.Execute(Nothing, delivery.Field(Of Integer)("purchaseorderlineid"), 2D, 3).Success)

        Dim row = RENNONOR.DataLayer.ProductItemCost_List.Get(order.Field(Of Integer)("productid")).Data.Rows(0)
        Assert.Equal(11D, row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.ITEMFULLCOST))
        Assert.Equal(110D, row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.ITEMCOSTWEIGHTING))
        Assert.Equal(10D, row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.ITEMDELIVERYCOSTWEIGHTING))
        Assert.Equal(delivery.Field(Of Date)("movementdatetime"), row.Field(Of Date)(Silos.ProductItemCost_List.Fields.MOVEMENTDATETIME))
    End Sub

    ''' <summary>
    ''' After the delivery, the stored average cost must be the 11.00 full cost, which includes the
    ''' 1.00 of delivery on each bottle.
    ''' </summary>
    <Fact>
    Public Sub CalcAvgCostStoresTheACPCalculationsAverageFullCostWithItsDelivery()
        Dim productID = AddDeliveredOrderWithDelivery().Field(Of Integer)("productid")

        Assert.True(RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(productID, False).Success)
        Assert.Equal(11D, AddRows("SELECT itemcostprice FROM dbo.product WHERE productid = " & productID).Field(Of Decimal)("itemcostprice"))
    End Sub

    ''' <summary>
    ''' The numbers are checked in one array: a multiplier of 12 / 6 = 2 bottles per magnum, a
    ''' bottling cost of 30 / 6 = 5.00 and a misc cost of 6 / 6 = 1.00 a magnum, a full cost of 2 ×
    ''' 11 + 5 + 1 = 28.00, and a calculation quantity of 6 magnums. The magnum's stored average
    ''' cost must then be 28.00 too.
    ''' </summary>
    <Fact>
    Public Sub AProductBottledInBondCostsTheWineItTakesPlusItsBottlingAndMiscCosts()
        ' 12 bottles at GBP 10.00 with GBP 12.00 of delivery (GBP 11.00 a bottle) bottled into 6 magnums for GBP 30.00 of
        ' bottling and GBP 6.00 of misc costs: 2 x 11.00 + 5.00 + 1.00 = GBP 28.00 a magnum
        Dim rows = AddDeliveredBondedWineAndMagnum()
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), magnumID = rows.Field(Of Integer)("magnumid")
        Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 9, Nothing, 127, 127, Nothing, Nothing).ReturnValue
        ' The item bottles all 12 bottles into 6 magnums, with 30.00 and 6.00 in the two amount
        ' positions that the single-bottling test left at 0.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(12D, pickList, Nothing, 30D, "PT-BTL", Nothing, 6D, rows.Field(Of Integer)("productid"), lineID, Nothing, 6D, magnumID, Nothing, Nothing, Nothing).Success)
        Dim processed = RENNONOR.DataLayer.BondedPickList_OurBottling.Execute(pickList)
        Assert.True(processed.Success, processed.ExtendedErrorMessage)

        Dim row = RENNONOR.DataLayer.ProductItemCost_List.Get(magnumID).Data.Rows(0)
        Assert.Equal({2D, 5D, 1D, 28D, 6D}, {row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.BOTTLINGMULTIPLIER), row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.BOTTLINGITEMCOST),
                     row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.BOTTLINGMISCITEMCOST), row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.ITEMFULLCOST),
                     row.Field(Of Decimal)(Silos.ProductItemCost_List.Fields.CALCQTY)})
        ' The average cost is worked out after the bottling, so it can take its figures from the
        ' bottling cost row checked above.
        Assert.True(RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(magnumID, False).Success)
        Assert.Equal(28D, AddRows("SELECT itemcostprice FROM dbo.product WHERE productid = " & magnumID).Field(Of Decimal)("itemcostprice"))
    End Sub

    ''' <summary>
    ''' After 12 bottles are bottled into 6 magnums under PT-MAG4, the magnum's holding at depot 127
    ''' must be listed under the wine's purchase line, with its rotation and a quantity of 6.
    ''' </summary>
    <Fact>
    Public Sub ABondedSalesLineOffersAProductBottledInBondFromItsHoldingUnderTheWinesLine()
        ' 12 bottles bottled in bond into 6 magnums (BS Bottling, rotation PT-MAG4): a bonded sales line's Rotation/Order No >>
        ' for the magnum lists their holding under the wine's purchase order line
        Dim rows = AddDeliveredBondedWineAndMagnum()
        Dim lineID = rows.Field(Of Integer)("purchaseorderlineid"), magnumID = rows.Field(Of Integer)("magnumid")
        Dim pickList = RENNONOR.DataLayer.BondedPickList.Save(Nothing, 9, Nothing, 127, 127, Nothing, Nothing).ReturnValue
        ' PT-MAG4 is given as the new rotation for the magnums, where the other bottling tests
        ' left it empty.
        Assert.True(RENNONOR.DataLayer.BondedPickListItem.Save(12D, pickList, Nothing, Nothing, "PT-BTL", Nothing, Nothing, rows.Field(Of Integer)("productid"), lineID, Nothing, 6D, magnumID, "PT-MAG4", Nothing, Nothing).Success)
        Assert.True(RENNONOR.DataLayer.BondedPickList_OurBottling.Execute(pickList).Success)

        ' Each row is joined as "line rotation quantity", with the quantity formatted without
        ' decimals, so one array compare checks the line, the rotation and the 6 together.
        Dim holdings = RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.Get(Nothing, 127, magnumID, Nothing).Data.AsEnumerable.Select(Function(r) String.Join(" ", r.Field(Of Integer)(Silos.BondedStockPurchaseSummary_Search.Fields.PURCHASEORDERLINEID),
            r.Field(Of String)(Silos.BondedStockPurchaseSummary_Search.Fields.ROTATIONNO), r.Field(Of Decimal)(Silos.BondedStockPurchaseSummary_Search.Fields.CURRENTSTOCKQTY).ToString("0")))
        Assert.Equal({lineID & " PT-MAG4 6"}, holdings)
    End Sub

End Class
