Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Product prices and supplier invoices as Product Details and Supplier Invoices save and list them,
''' through the SQL Server stand-in and the database.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class PriceAndInvoiceTests

    ''' <summary>
    ''' Makes a new shared data layer and opens it as the administrator. Every test calls this first
    ''' and closes the connection in its Finally.
    ''' </summary>
    Private Shared Sub OpenAsAdmin()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
    End Sub

    <Fact>
    Public Sub ASupplierInvoiceIsListedByItsInvoiceDate()
        OpenAsAdmin()
        Try
            ' A unique invoice number lets the filtered Get below match only this run's invoice.
            Dim invoiceNo = "INV-" & Guid.NewGuid.ToString("N").Substring(0, 12)
            ' The invoice is dated three days back, inside the 30-days-to-today window of the Get
            ' below, so exactly one row must come back.
            Dim saved = RENNONOR.DataLayer.SupplierInvoice.Save(1, Today.AddDays(-3), Nothing, invoiceNo, Nothing, 4, 100D, 120D, 20D)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            Dim invoices = RENNONOR.DataLayer.SupplierInvoice.Get(Today.AddDays(-30), Today, invoiceNo, Nothing, Nothing, Nothing)

            Assert.True(invoices.IsSingleRow, invoices.ExtendedErrorMessage)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ARetailPriceBecomesTheProductsRetailPrice()
        OpenAsAdmin()
        Try
            ' A unique product name keeps repeated runs from clashing on a name.
            Dim product = RENNONOR.DataLayer.Product.Save(Nothing, True, Nothing, Nothing, Nothing, Nothing, "Price test " & Guid.NewGuid.ToString("N"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(product.Success, product.ExtendedErrorMessage)

            ' A retail, duty-paid price of 18.50 must show up as the product's own retail price.
            Dim price = RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, product.ReturnValue, Constants.Enums.StockType.DutyPaid, 18.5D, Nothing)
            Assert.True(price.Success, price.ExtendedErrorMessage)

            Assert.Equal(18.5D, CDec(RENNONOR.DataLayer.Product.Get(product.ReturnValue).GetSingleValue(Of Decimal?)(Silos.Product.Fields.RETAILPRICE)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ATradePriceChangedToAnotherClientTypeIsNoLongerTheProductsTradePrice()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            ' VAT type 1 with an item cost of 7.00. Only the product ID is used; clientID is
            ' filled but not read here.
            Dim productID = NewWine(1, 7D, clientID)
            ' The trade price row's ID comes back in ReturnValue, and the save below passes it
            ' back to edit that row.
            Dim trade = RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Trade, productID, Constants.Enums.StockType.DutyPaid, 14.4D, Nothing)
            Assert.True(trade.Success, trade.ExtendedErrorMessage)

            ' Product Prices: the row's Client Type changed from Trade to Private.
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Private, productID, Constants.Enums.StockType.DutyPaid, 14.4D, trade.ReturnValue).Success)

            ' With its only trade row moved to Private, the product must have no trade price left
            ' (Nothing, not 14.40).
            Assert.Null(RENNONOR.DataLayer.Product.Get(productID).GetSingleValue(Of Decimal?)(Silos.Product.Fields.TRADEPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AProductsBondedPriceCanBeDeletedInItsEditor()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 7D, clientID)
            ' A retail, bonded price of 10.00. Its row ID is used for the delete below.
            Dim bonded = RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, productID, Constants.Enums.StockType.Bonded, 10D, Nothing)
            Assert.True(bonded.Success, bonded.ExtendedErrorMessage)

            ' Product Details, Bonded Price >>, Delete.
            Dim deleted = RENNONOR.DataLayer.ProductPrice.Delete(bonded.ReturnValue)

            Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
            ' After the delete the product's bonded price must be empty again.
            Assert.Null(RENNONOR.DataLayer.Product.Get(productID).GetSingleValue(Of Decimal?)(Silos.Product.Fields.BONDEDPRICE))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    ''' <summary>An active wine of the given VAT type and item cost, and a client; returns the product.</summary>
    Private Shared Function NewWine(vatTypeID As Integer, itemCostPrice As Decimal, ByRef clientID As Integer) As Integer
        ' The client gets a unique name, so each call makes a new client that only this test's
        ' orders belong to.
        Dim client = RENNONOR.DataLayer.Client.Save(Nothing, Nothing, "vat client " & Guid.NewGuid.ToString("N").Substring(0, 8), Nothing, Nothing, 2,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        ' Hands the client ID back through the ByRef parameter, so a test gets both the client and
        ' the product from one call.
        clientID = CInt(client.ReturnValue)
        ' The VAT type is passed through; the tests here always pass 1, and their assertions
        ' expect it to mean a 20% rate.
        Dim product = RENNONOR.DataLayer.Product.Save(Nothing, True, Nothing, Nothing, Nothing, Nothing, "vat wine " & Guid.NewGuid.ToString("N").Substring(0, 8), Nothing, Nothing, 1, Nothing, Nothing, Nothing, vatTypeID, Nothing)
        Assert.True(product.Success, product.ExtendedErrorMessage)
        ' The item cost is written with a plain UPDATE on the data layer's open connection.
        ' InvariantCulture formats the decimal with a "." separator, so a cost such as 7.5 reaches
        ' SQL as 7.5 and not 7,5 on a machine set up that way.
        Using command As New SqlCommand(String.Format(Globalization.CultureInfo.InvariantCulture, "UPDATE dbo.product SET itemcostprice = {0} WHERE productid = {1}", itemCostPrice, CInt(product.ReturnValue)), RENNONOR.DataLayer.DBConnection.Conn)
            command.ExecuteNonQuery()
        End Using
        Return CInt(product.ReturnValue)
    End Function

    <Fact>
    Public Sub ADutyPaidLineAndDeliveryTakeTheVATRateAsAFraction()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 5D, clientID)
            ' The order's delivery is 6.00 inc VAT. The delivery check below expects 6.00 / 1.2 =
            ' 5.00 exc VAT.
            Dim order = RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, 6D, Nothing, Nothing, Nothing)
            Assert.True(order.Success, order.ExtendedErrorMessage)
            ' One duty-paid line at 12.00 inc VAT for one item of the new wine.
            Dim line = RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, Nothing, 12D, 1D, Nothing, productID, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(line.Success, line.ExtendedErrorMessage)
            ' Line totals are worked out before order totals, since the order's totals are built
            ' from its lines.
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(order.ReturnValue).Success)
            Assert.True(RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(order.ReturnValue).Success)

            Dim saved = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, line.ReturnValue)
            ' The rate is stored as the fraction 0.2, not 20. 12.00 inc VAT then splits as 12.00 /
            ' 1.2 = 10.00 net and 2.00 VAT.
            Assert.Equal(0.2D, saved.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.VATRATE).Value)
            Assert.Equal(10D, saved.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICEEXCVAT).Value)
            Assert.Equal(2D, saved.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICEVAT).Value)
            Assert.Equal(5D, RENNONOR.DataLayer.SalesOrder.Get(order.ReturnValue).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DELIVERYEXCVAT).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AConfirmedSaleKeepsTheCostItWasSoldAtInTheSalesAnalysis()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            ' The wine costs 5.00 when it is sold.
            Dim productID = NewWine(1, 5D, clientID)
            Dim order = RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(order.Success, order.ExtendedErrorMessage)
            Dim line = RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, Nothing, 12D, 1D, Nothing, productID, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(line.Success, line.ExtendedErrorMessage)
            ' Confirming the order is what must fix the line's cost at 5.00.
            Assert.True(RENNONOR.DataLayer.SalesOrder_Confirm.Execute(order.ReturnValue).Success)

            ' The wine costs more afterwards, and the order's line totals are worked out again.
            Using command As New SqlCommand("UPDATE dbo.product SET itemcostprice = 9 WHERE productid = " & productID, RENNONOR.DataLayer.DBConnection.Conn)
                command.ExecuteNonQuery()
            End Using
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(order.ReturnValue).Success)

            Dim analysis = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.Get(ClientID:=clientID)
            ' Even after the cost rose to 9.00 and the line totals were worked out again, the
            ' confirmed line must still report 5.00.
            Assert.Equal(5D, CDec(analysis.Data.Rows(0)(Silos.SalesOrderLine_SalesAnalysis.Fields.ITEMCOSTPRICE)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ADutyPaidSaleOffersItsDutyPaidLineInTheSalesAnalysis()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 5D, clientID)
            Dim order = RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(order.Success, order.ExtendedErrorMessage)
            ' A duty-paid line for the new client, so the analysis row below must be this line.
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, Nothing, 12D, 1D, Nothing, productID, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing).Success)

            ' View Related > Duty Paid Line >> is offered where IsDutyPaid is set.
            Dim analysis = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.Get(ClientID:=clientID)
            Assert.True(CBool(analysis.Data.Rows(0)(Silos.SalesOrderLine_SalesAnalysis.Fields.ISDUTYPAID)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnExceptionPriceIsItsIncVATPriceAndItsMarginIsAFractionBeforeVAT()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            ' A wine that costs 15.00 with VAT type 1, the 20% rate.
            Dim productID = NewWine(1, 15D, clientID)
            ' 20.00 is the client's price inc VAT. The role of 30.00 is not checked against any
            ' derived value below.
            Dim price = RENNONOR.DataLayer.ClientPrice.Save(clientID, Nothing, 30D, 20D, productID, Nothing)
            Assert.True(price.Success, price.ExtendedErrorMessage)

            Dim listed = RENNONOR.DataLayer.ClientPrice_List.Get(ClientID:=clientID)

            Assert.True(listed.IsSingleRow, listed.ExtendedErrorMessage)
            ' The margin is taken on the price before VAT: 20.00 / 1.2 = 16.67, and (16.67 -
            ' 15.00) / 16.67 comes to 0.1.
            Assert.Equal(0.1D, listed.GetSingleValue(Of Decimal?)(Silos.ClientPrice_List.Fields.MARGIN).Value)
            Assert.Equal(0.3333D, listed.GetSingleValue(Of Decimal?)(Silos.ClientPrice_List.Fields.CLIENTMARGIN).Value)
            ' The ex-VAT price is rounded to two places, 16.666... to 16.67, while the inc-VAT
            ' price stays at the 20.00 entered.
            Assert.Equal(16.67D, listed.GetSingleValue(Of Decimal?)(Silos.ClientPrice_List.Fields.PRICEEXCVAT).Value)
            Assert.Equal(20D, listed.GetSingleValue(Of Decimal?)(Silos.ClientPrice_List.Fields.PRICEINCVAT).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ABondedPriceHasNoVATAndItsMarginIsOnThePriceItself()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 7D, clientID)
            ' A trade, bonded price of 19.25 on a wine that costs 7.00.
            Dim price = RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Trade, productID, Constants.Enums.StockType.Bonded, 19.25D, Nothing)
            Assert.True(price.Success, price.ExtendedErrorMessage)

            Dim listed = RENNONOR.DataLayer.ProductPrice_List.Get(ProductID:=productID)

            Assert.True(listed.IsSingleRow, listed.ExtendedErrorMessage)
            Assert.Equal(19.25D, listed.GetSingleValue(Of Decimal?)(Silos.ProductPrice_List.Fields.PRICEEXCVAT).Value)
            ' A bonded price carries no VAT, so the ex-VAT price equals the 19.25 entered.
            Assert.Equal(0D, listed.GetSingleValue(Of Decimal?)(Silos.ProductPrice_List.Fields.VAT).Value)
            ' The margin is on the price itself: (19.25 - 7.00) / 19.25 = 12.25 / 19.25 = 0.63636,
            ' shown rounded to 0.6364.
            Assert.Equal(0.6364D, listed.GetSingleValue(Of Decimal?)(Silos.ProductPrice_List.Fields.MARGIN).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AProductPricesRRPIsAnAmount()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 7D, clientID)
            ' 18.00 is saved as a retail, duty-paid price, and the RRP must read back as that
            ' 18.00 amount, not as a rate or margin.
            Assert.True(RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, productID, Constants.Enums.StockType.DutyPaid, 18D, Nothing).Success)

            Dim listed = RENNONOR.DataLayer.ProductPrice_List.Get(ProductID:=productID)

            Assert.Equal(CType(18D, Decimal?), listed.GetSingleValue(Of Decimal?)(Silos.ProductPrice_List.Fields.RRP))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrdersSalesAnalysisLinesAddUpToItsNetTotalWithItsCreditAndDelivery()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim productID = NewWine(1, 5D, clientID)
            ' 6.00 inc VAT of delivery becomes 5.00 net at the 20% rate.
            Dim order = RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, 6D, Nothing, Nothing, Nothing)
            Assert.True(order.Success, order.ExtendedErrorMessage)
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, Nothing, 12D, 1D, Nothing, productID, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing).Success)
            ' The credit's amounts fit the 20% rate: 2.00 net plus 0.40 VAT gives 2.40.
            Assert.True(RENNONOR.DataLayer.SalesOrderCreditLine.Save(2.4D, 1D, 2D, 2.4D, 0.4D, 4, Nothing, Nothing, Nothing, Nothing, Nothing, order.ReturnValue, Nothing).Success)
            Assert.True(RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(order.ReturnValue).Success)

            ' 10.00 of wine, 5.00 delivery and a 2.00 credit, all exc VAT: 13.00, as the order's own net total.
            Dim analysis = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.Get(ClientID:=clientID)
            ' The net total is compared with the sum of the analysis lines, so an order left out
            ' of the analysis, or a credit with the wrong sign, shows up as a difference.
            Assert.Equal(RENNONOR.DataLayer.SalesOrder.Get(order.ReturnValue).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.NETTOTALEXCVAT).Value,
                         analysis.Data.AsEnumerable().Sum(Function(row) row.Field(Of Decimal)(Silos.SalesOrderLine_SalesAnalysis.Fields.LINEPRICEEXCVAT)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnExceptionGroupPricesMarginIsAFractionBeforeVATAsTheClientsExceptionPrices()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            ' A wine that costs 15.00, the same figures as the client exception price test above.
            Dim productID = NewWine(1, 15D, clientID)
            Dim group = RENNONOR.DataLayer.ClientPriceGroup.Save(Nothing, "margin group " & Guid.NewGuid.ToString("N").Substring(0, 8))
            Assert.True(group.Success, group.ExtendedErrorMessage)
            ' The Sales Line editor writes its Item Price Inc VAT into the group's price.
            Assert.True(RENNONOR.DataLayer.ClientPriceGroupPrice.Save(group.ReturnValue, Nothing, 20D, productID).Success)

            Dim listed = RENNONOR.DataLayer.ClientPriceGroupPrice.Get(group.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing)

            Assert.True(listed.IsSingleRow, listed.ExtendedErrorMessage)
            ' The group's price of 20.00 inc VAT is 16.67 before VAT, so the margin is (16.67 -
            ' 15.00) / 16.67 = 0.1, the same as a client's exception price.
            Assert.Equal(0.1D, listed.GetSingleValue(Of Decimal?)(Silos.ClientPriceGroupPrice.Fields.MARGIN).Value)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AMixedCaseIsSoldAtTheCostOfItsItems()
        OpenAsAdmin()
        Try
            Dim clientID As Integer
            Dim redID = NewWine(1, 5D, clientID)
            Dim whiteID = NewWine(1, 7D, clientID)
            ' The selection is a new mixed case, to be filled with six of each wine below.
            Dim selection = RENNONOR.DataLayer.ProductSelection.Save(True, Nothing, Nothing, "mixed case " & Guid.NewGuid.ToString("N").Substring(0, 8), Nothing)
            Assert.True(selection.Success, selection.ExtendedErrorMessage)
            Assert.True(RENNONOR.DataLayer.ProductSelectionItem.Save(selection.ReturnValue, redID, 6).Success)
            Assert.True(RENNONOR.DataLayer.ProductSelectionItem.Save(selection.ReturnValue, whiteID, 6).Success)
            Dim order = RENNONOR.DataLayer.SalesOrder.Save(clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(order.Success, order.ExtendedErrorMessage)
            ' The order line sells the selection's ID where a product ID would go, for 120.00 inc
            ' VAT.
            Assert.True(RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(Nothing, Nothing, 120D, 1D, Nothing, selection.ReturnValue, order.ReturnValue, Nothing, Nothing, Nothing, Nothing, Nothing).Success)

            ' Product Selections shows the case's cost as its items' (6 x 5.00 + 6 x 7.00).
            Dim analysis = RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.Get(ClientID:=clientID)
            ' The line's cost must be 6 x 5.00 + 6 x 7.00 = 72.00; GetValueOrDefault turns a
            ' missing cost into 0, which fails the check.
            Assert.Equal(72D, analysis.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine_SalesAnalysis.Fields.ITEMCOSTPRICE).GetValueOrDefault)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
