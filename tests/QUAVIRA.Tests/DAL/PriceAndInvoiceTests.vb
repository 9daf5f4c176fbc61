Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Product prices and supplier invoices as Product Details and Supplier Invoices save and list them,
''' through the SQL Server stand-in and the database.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class PriceAndInvoiceTests

    Private Shared Sub OpenAsAdmin()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
    End Sub

    <Fact>
    Public Sub ASupplierInvoiceIsListedByItsInvoiceDate()
        OpenAsAdmin()
        Try
            Dim invoiceNo = "INV-" & Guid.NewGuid.ToString("N").Substring(0, 12)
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
            Dim product = RENNONOR.DataLayer.Product.Save(Nothing, True, Nothing, Nothing, Nothing, Nothing, "Price test " & Guid.NewGuid.ToString("N"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(product.Success, product.ExtendedErrorMessage)

            Dim price = RENNONOR.DataLayer.ProductPrice.Save(Constants.Enums.ClientType.Retail, product.ReturnValue, Constants.Enums.StockType.DutyPaid, 18.5D, Nothing)
            Assert.True(price.Success, price.ExtendedErrorMessage)

            Assert.Equal(18.5D, CDec(RENNONOR.DataLayer.Product.Get(product.ReturnValue).GetSingleValue(Of Decimal?)(Silos.Product.Fields.RETAILPRICE)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
