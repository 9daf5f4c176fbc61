Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports EventStatus = QUAVIRA.Common.DAL.Constants.Enums.EventStatus

Namespace Jobs

    ''' <summary>
    ''' The WooCommerce and Sage jobs run by JobManager, as the Job Manager Service runs them, against a
    ''' shop stand-in and a Sage company of the tests' own (OwnShopAndSage), as the seeded administrator.
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class ShopAndSageJobTests
        Implements IClassFixture(Of OwnShopAndSage)

        ''' <summary>
        ''' Base address of the fixture's shop API. It ends in a slash, so resource names such as
        ''' "products" are appended directly.
        ''' </summary>
        Private ReadOnly SHOPURL As String
        ''' <summary>
        ''' The class fixture is created once before the first test of the class and disposed after
        ''' the last, so all tests share one shop and one accounts company.
        ''' </summary>
        Private ReadOnly _own As OwnShopAndSage

        ''' <summary>
        ''' The fixture instance is passed in by the test framework. The shop's address is copied
        ''' for the requests the tests send themselves.
        ''' </summary>
        Public Sub New(own As OwnShopAndSage)
            _own = own
            SHOPURL = own.ShopUrl
        End Sub

        ''' <summary>
        ''' Replaces the shared data layer with a fresh one connected as admin. Every test calls
        ''' this first and closes the connection in its Finally.
        ''' </summary>
        Private Shared Sub Open()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        End Sub

        ''' <summary>
        ''' Runs a job by its job definition ID and requires Completed. On failure the message holds
        ''' the job's error and its notes, on separate lines.
        ''' </summary>
        Private Shared Sub Run(jobDefID As Integer)
            Dim result = JobManager.Execute(jobDefID:=jobDefID)
            Assert.True(result.Result = EventStatus.Completed, $"{result.JobErrorMessage}{vbCrLf}{result.NotesText}")
        End Sub

        ''' <summary>
        ''' Runs any statement that returns rows and gives back the first column of the first row,
        ''' or Nothing when there are none. INSERT, UPDATE and DELETE statements are given RETURNING
        ''' clauses so they come through here too, often with the value discarded.
        ''' </summary>
        Private Shared Function SqlValue(sql As String) As Object
            Dim ci = RENNONOR.DataLayer.ExecuteSqlSelect(sql)
            Assert.True(ci.Success, ci.ExtendedErrorMessage)
            ' With two or more rows only the first is read, so callers that need exactly one row
            ' select it themselves.
            Return If(ci.Data.Rows.Count = 0, Nothing, ci.Data.Rows(0)(0))
        End Function

        <Fact>
        Public Sub AFullSyncSendsATopLevelCategoryAndTheExportRunsAfterIt()
            Open()
            Try
                ' The GUID makes the category name unique, so the export rows and shop data
                ' checked below belong to this run alone.
                Dim name As String = $"Test Category {Guid.NewGuid():N}"
                Assert.True(RENNONOR.DataLayer.ProductCategory.Save(Nothing, name, 1).Success)

                ' Both definitions are run in this order: the full sync first, then the export.
                Run(173) ' Woo Commerce Export Full Sync
                Run(139) ' Woo Commerce Export

                ' Assert.Equal compares True with the boxed value read, so the issent column must
                ' come back as a Boolean that is true.
                Assert.Equal(True, SqlValue($"SELECT issent FROM dbo.woocommerceexport_category WHERE categoryname = '{name}'"))
                ' The shop keeps its data in the fixture's file. The category must be there by
                ' name with parent 0, that is, at the top level; \s* allows any spacing in the
                ' JSON.
                Assert.Matches($"""name"":\s*""{name}"",\s*""parent"":\s*0", IO.File.ReadAllText(_own.ShopData))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductMadeActiveAgainIsPublishedInTheShopAgain()
            Open()
            Try
                ' "T" plus the GUID's hex digits, cut to 12 characters, for example
                ' "T3f9a1c2b7d0e". It serves as both product name and code.
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                ' The product is inserted directly, active and always listed. RETURNING gives its
                ' ID for the updates below.
                Dim productID = SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebalways) " &
                                         $"VALUES ('{sku}', '{sku}', 1, 1, true, true) RETURNING productid")
                ' Fetches the shop's product list filtered by this SKU, with Basic credentials. It
                ' is called after each export to see the status the shop now holds.
                Dim shopProduct = Function()
                                      Using web As New Net.WebClient()
                                          web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                                          Return web.DownloadString(SHOPURL & "products?sku=" & sku)
                                      End Using
                                  End Function

                ' The full sync first puts the product in the shop, so the exports after it change
                ' an existing listing.
                Run(173) ' Woo Commerce Export Full Sync adds it
                ' With the product inactive, the next export must leave it as a draft. Made active
                ' again, the following export must publish it again.
                SqlValue($"UPDATE dbo.product SET isactive = false WHERE productid = {productID} RETURNING productid")
                Run(139) ' Woo Commerce Export sets it to draft
                Assert.Matches("""status"":\s*""draft""", shopProduct())
                SqlValue($"UPDATE dbo.product SET isactive = true WHERE productid = {productID} RETURNING productid")
                Run(139)
                Assert.Matches("""status"":\s*""publish""", shopProduct())
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductPutInACategoryIsShownInItInTheShop()
            Open()
            ' The SKU is set before Try so that Finally can take the product off the list even
            ' when an assertion fails.
            Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
            Try
                Dim productID = SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebalways) " &
                                         $"VALUES ('{sku}', '{sku}', 1, 1, true, true) RETURNING productid")
                Run(173) ' Woo Commerce Export Full Sync adds it
                ' The category is named after the SKU, so it is unique to this run and easy to
                ' find by name.
                Assert.True(RENNONOR.DataLayer.ProductCategory.Save(Nothing, sku, 1).Success)
                ' The product's category is looked up by that name and set, after the full sync
                ' has already sent the product.
                SqlValue($"UPDATE dbo.product SET productcategoryid = (SELECT productcategoryid FROM dbo.productcategory WHERE productcategoryname = '{sku}') WHERE productid = {productID} RETURNING productid")

                Run(139) ' Woo Commerce Export

                Using web As New Net.WebClient()
                    web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                    ' The expected ID is read from the export's category table. "\{" matches the
                    ' JSON's literal brace, and \b keeps the ID from matching only the start of a
                    ' longer number.
                    Assert.Matches($"""categories"":\s*\[\s*\{{\s*""id"":\s*{SqlValue($"SELECT woocommercecategoryid FROM dbo.woocommerceexport_category WHERE categoryname = '{sku}'")}\b", web.DownloadString(SHOPURL & "products?sku=" & sku))
                End Using
            Finally
                ' Off the list again, so the shared database's export does not send it to another shop.
                SqlValue($"UPDATE dbo.product SET iswebalways = false WHERE productcode = '{sku}' RETURNING productid")
                ' The product's export row is removed too, so later exports do not act on it.
                SqlValue($"DELETE FROM dbo.woocommerceexport_product WHERE sku = '{sku}' RETURNING productid")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ASageSyncRunFromTheProgramIsLoggedAsItsUsers()
            Open()
            Try
                ' The seeded admin's user ID, used both as the requesting user and as the expected
                ' value.
                Dim adminID = SqlValue("SELECT dbuserid FROM dbo.dbuser WHERE username = 'admin'")

                ' The local user ID is passed in, as a run started from the program passes it.
                Dim result = JobManager.Execute(jobDefID:=33, localUserID:=CInt(adminID)) ' Sage Quick Sync, as the Sage Sync screen runs it

                Assert.True(result.Result = EventStatus.Completed, $"{result.JobErrorMessage}{vbCrLf}{result.NotesText}")
                ' The newest event log row of type 3 must name the admin as requester. This relies
                ' on this run's row being the latest of that type.
                Assert.Equal(adminID, SqlValue("SELECT requestedbyuid FROM dbo.eventlog WHERE eventtypeid = 3 ORDER BY eventlogid DESC LIMIT 1"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductListedIfInStockIsListedDutyPaidAndInBondWhereTheShopsLocationsHoldItsStock()
            Open()
            Try
                ' Two SKUs: the first is given stock below, the second none.
                Dim skus = {$"T{Guid.NewGuid():N}".Substring(0, 12), $"T{Guid.NewGuid():N}".Substring(0, 12)}
                ' Both products are listed only if in stock (iswebifstock), not always listed.
                Dim productIDs = skus.Select(Function(sku) SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebifstock) " &
                                                                    $"VALUES ('{sku}', '{sku}', 1, 1, true, true) RETURNING productid")).ToArray()
                ' The first has 12 duty paid at the shop's duty paid location and 12 bonded at its bonded location, the second none.
                SqlValue($"INSERT INTO dbo.currentstock (productid, stocklocationid, stocktypeid, stockqty) " &
                         $"SELECT {productIDs(0)}, min(sl.stocklocationid), t.stocktypeid, 12 FROM dbo.config c CROSS JOIN (VALUES (1), (3)) t (stocktypeid) " &
                         $"JOIN dbo.stocklocation sl ON sl.locationid = CASE t.stocktypeid WHEN 1 THEN c.woocommercedutypaidlocationid ELSE c.woocommercebondedlocationid END " &
                         $"GROUP BY t.stocktypeid RETURNING currentstockid")
                ' Like shopProduct above but with the SKU as a parameter, so both the duty paid
                ' SKU and the "-IB" bonded SKU can be fetched.
                Dim shopProducts = Function(sku As String)
                                       Using web As New Net.WebClient()
                                           web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                                           Return web.DownloadString(SHOPURL & "products?sku=" & sku)
                                       End Using
                                   End Function

                ' The full sync alone is expected to set the listing flags and send the listings.
                Run(173) ' Woo Commerce Export Full Sync

                ' Missing flags are turned into false by coalesce, so the text is always two
                ' booleans, for example "true|true" and not NULL.
                Assert.Equal("true|true", SqlValue($"SELECT coalesce(iswebdutypaid, false) || '|' || coalesce(iswebbonded, false) FROM dbo.product WHERE productid = {productIDs(0)}"))
                ' [^}]* keeps the match inside one product object, so "publish" must belong to the
                ' product with this name.
                Assert.Matches($"""name"":\s*""{skus(0)}"",[^}}]*""status"":\s*""publish""", shopProducts(skus(0)))
                ' The bonded listing has its own SKU with "-IB" appended and its name with " (In
                ' Bond)" appended.
                Assert.Matches($"""name"":\s*""{skus(0)} \(In Bond\)"",[^}}]*""status"":\s*""publish""", shopProducts(skus(0) & "-IB"))
                Assert.Equal("false|false", SqlValue($"SELECT coalesce(iswebdutypaid, false) || '|' || coalesce(iswebbonded, false) FROM dbo.product WHERE productid = {productIDs(1)}"))
                ' With no stock the second product has no listing, so the shop answers an empty
                ' JSON array.
                Assert.Equal("[]", shopProducts(skus(1)).Trim())
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductInBondIsListedInTheShopByTheCaseAsItsOrdersAreImported()
            Open()
            Try
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                Dim productID = SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebifstock) " &
                                         $"VALUES ('{sku}', '{sku}', 1, 1, true, true) RETURNING productid")
                ' 10.00 a bottle in bond, and 24 bottles in bond at the shop's bonded location: two cases of 12.
                SqlValue($"WITH pp AS (INSERT INTO dbo.productprice (productid, stocktypeid, itemprice) VALUES ({productID}, 3, 10) RETURNING productpriceid) " &
                         $"UPDATE dbo.product SET bondedproductpriceid = (SELECT productpriceid FROM pp) WHERE productid = {productID} RETURNING productid")
                ' 24 units of stock type 3 are placed at the lowest stock location of the shop's
                ' bonded location.
                SqlValue($"INSERT INTO dbo.currentstock (productid, stocklocationid, stocktypeid, stockqty) SELECT {productID}, min(sl.stocklocationid), 3, 24 " &
                         $"FROM dbo.config c JOIN dbo.stocklocation sl ON sl.locationid = c.woocommercebondedlocationid RETURNING currentstockid")

                ' The refresh procedure is called directly, without a job, so only the export
                ' tables change and nothing goes to the shop.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)

                ' The import takes a shop order's quantity of it as cases of its case size and its price as the case's.
                Assert.Equal(12, SqlValue($"SELECT ""CASESIZE"" FROM dbo.usp_getwoocommerceexport_productbysku('{sku}-IB')"))
                ' 10.00 a bottle times a case of 12 gives 120.00 a case. 24 bottles divided by 12
                ' gives a stock of 2 cases.
                Assert.Equal("120.00|2", SqlValue($"SELECT regularprice::numeric(10, 2) || '|' || stockquantity FROM dbo.woocommerceexport_product WHERE sku = '{sku}-IB'"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductWithLessThanACaseInBondIsNotListedInBond()
            Open()
            Try
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                Dim productID = SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebifstock) " &
                                         $"VALUES ('{sku}', '{sku}', 1, 1, true, true) RETURNING productid")
                ' 6 bottles in bond at the shop's bonded location: half a case of 12, no case for the shop to sell.
                SqlValue($"INSERT INTO dbo.currentstock (productid, stocklocationid, stocktypeid, stockqty) SELECT {productID}, min(sl.stocklocationid), 3, 6 " &
                         $"FROM dbo.config c JOIN dbo.stocklocation sl ON sl.locationid = c.woocommercebondedlocationid RETURNING currentstockid")

                ' 6 bottles against a case size of 12 makes no whole case.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)

                ' So the product is not marked for a bonded listing.
                Assert.Equal(False, SqlValue($"SELECT iswebbonded FROM dbo.product WHERE productid = {productID}"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AZeroRatedProductIsListedDutyPaidWithoutTax()
            Open()
            Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
            Try
                ' Always listed, with VAT type 2.
                SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebalways) " &
                         $"VALUES ('{sku}', '{sku}', 1, 2, true, true) RETURNING productid") ' VAT type Zero

                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)

                ' The export row must carry tax status "none", so the shop charges no tax on it.
                Assert.Equal("none", SqlValue($"SELECT taxstatus FROM dbo.woocommerceexport_product WHERE sku = '{sku}'"))
            Finally
                ' Cleanup turns off always-listed, so later exports in the shared database skip
                ' it. Its export row is not removed here.
                SqlValue($"UPDATE dbo.product SET iswebalways = false WHERE productcode = '{sku}' RETURNING productid")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AListedProductTheShopNoLongerHoldsIsAddedAgainNotUpdated()
            Open()
            Try
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                ' Sent once to a shop that no longer holds it (no product of that ID came back from the shop).
                SqlValue($"WITH p AS (INSERT INTO dbo.product (productname, producttypeid, vattypeid, isactive) VALUES ('{sku}', 1, 1, true) RETURNING productid) " &
                         $"INSERT INTO dbo.woocommerceexport_product (productid, isbonded, sku, name, regularprice, status, taxstatus, isweb, woocommerceproductid) " &
                         $"SELECT productid, false, '{sku}', '{sku}', 12, 'publish', 'taxable', true, 2000000000 FROM p RETURNING exportproductid")

                ' The shop product ID 2000000000 matches no row of the shop's imported products.
                ' Calc must therefore mark the row to add and not to update.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Calc.Execute().Success)

                ' The two flags are joined as text, for example "true|false".
                Assert.Equal("true|false", SqlValue($"SELECT isadd || '|' || isupdate FROM dbo.woocommerceexport_product WHERE sku = '{sku}'"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ACategoryTheShopNoLongerHoldsIsAddedAgainAndItsProductsUpdated()
            Open()
            ' The SKU is set before Try so that Finally can clean up after a failed assertion.
            Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
            Try
                Assert.True(RENNONOR.DataLayer.ProductCategory.Save(Nothing, sku, 1).Success)
                SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebalways, productcategoryid) " &
                         $"SELECT '{sku}', '{sku}', 1, 1, true, true, productcategoryid FROM dbo.productcategory WHERE productcategoryname = '{sku}' RETURNING productid")
                ' The refresh creates the export rows for the new category and its product.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)
                ' Category and product sent to a shop that still holds the product but no longer the category.
                SqlValue($"UPDATE dbo.woocommerceexport_category SET woocommercecategoryid = 2000000000, prevcategoryname = categoryname WHERE categoryname = '{sku}' RETURNING categoryid")
                SqlValue($"INSERT INTO dbo.woocommerceimport_product (name, sku, status, woocommerceproductid) VALUES ('{sku}', '{sku}', 'publish', 2000000001) RETURNING woocommerceproductid")
                ' Records the export row as sent under shop ID 2000000001, which the imported
                ' products above hold.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_ProductSent.Execute(CInt(SqlValue($"SELECT exportproductid FROM dbo.woocommerceexport_product WHERE sku = '{sku}'")), 2000000001).Success)

                ' Expected result: the category is added again, and the product is updated so it
                ' follows the category.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Calc.Execute().Success)

                ' coalesce gives false when the category has no row in the function's result.
                ' Otherwise NULL would make the whole joined text NULL.
                Assert.Equal("true|true", SqlValue($"SELECT coalesce((SELECT ""ISADD"" FROM dbo.usp_getwoocommerceexport_category(1) WHERE ""CATEGORYNAME"" = '{sku}'), false) " &
                                                   $"|| '|' || isupdate FROM dbo.woocommerceexport_product WHERE sku = '{sku}'"))
            Finally
                SqlValue($"UPDATE dbo.product SET iswebalways = false WHERE productcode = '{sku}' RETURNING productid")
                ' The export and import rows made for this SKU are removed, so later Calc runs do
                ' not see them.
                SqlValue($"DELETE FROM dbo.woocommerceexport_product WHERE sku = '{sku}' RETURNING productid")
                SqlValue($"DELETE FROM dbo.woocommerceimport_product WHERE sku = '{sku}' RETURNING woocommerceproductid")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ASubCategoryTheShopHoldsUnderAParentItHoldsIsMatchedNotAddedAgain()
            Open()
            ' The name is set before Try for the cleanup of the imported categories.
            Dim name As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
            Try
                Assert.True(RENNONOR.DataLayer.ProductCategory.Save(Nothing, name, 1).Success)
                ' Adds a sub-category named the category's name plus " Sub" under the new
                ' category.
                SqlValue($"INSERT INTO dbo.productsubcategory (productcategoryid, productsubcategoryname) SELECT productcategoryid, '{name} Sub' FROM dbo.productcategory WHERE productcategoryname = '{name}' RETURNING productsubcategoryid")
                ' The refresh creates export rows for both levels before the shop's categories are
                ' made known.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)
                ' The shop holds both, the sub-category under the category, by IDs that the export does not know.
                SqlValue($"INSERT INTO dbo.woocommerceimport_category (categoryname, parentwoocommercecategoryid, woocommercecategoryid) VALUES ('{name}', 0, 2000000003), ('{name} Sub', 2000000003, 2000000004) RETURNING woocommercecategoryid")

                ' Calc is expected to match both by name and parentage and take the shop's IDs
                ' rather than add them again.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Calc.Execute().Success)

                ' Ordered by level, parent first: 2000000003 for the category, then 2000000004 for
                ' the sub-category. LIKE with the name as prefix finds both rows.
                Assert.Equal("2000000003|2000000004", SqlValue($"SELECT string_agg(woocommercecategoryid::varchar, '|' ORDER BY levelno) FROM dbo.woocommerceexport_category WHERE categoryname LIKE '{name}%'"))
            Finally
                ' Only the imported categories are removed. The categories and export rows made
                ' here stay.
                SqlValue($"DELETE FROM dbo.woocommerceimport_category WHERE categoryname LIKE '{name}%' RETURNING woocommercecategoryid")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AProductWhoseStrengthChangesIsUpdatedInTheShop()
            Open()
            Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
            Try
                ' Strength is stored as a fraction, so 0.135 is the 13.5% mentioned below.
                SqlValue($"INSERT INTO dbo.product (productname, productcode, producttypeid, vattypeid, isactive, iswebalways, productstrength) " &
                         $"VALUES ('{sku}', '{sku}', 1, 1, true, true, 0.135) RETURNING productid")
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)
                ' Sent with Strength 13.5%, and the shop holds it.
                SqlValue($"INSERT INTO dbo.woocommerceimport_product (name, sku, status, woocommerceproductid) VALUES ('{sku}', '{sku}', 'publish', 2000000002) RETURNING woocommerceproductid")
                ' Records the export row as sent under the shop ID that the imported product above
                ' holds, so the shop counts as holding it.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_ProductSent.Execute(CInt(SqlValue($"SELECT exportproductid FROM dbo.woocommerceexport_product WHERE sku = '{sku}'")), 2000000002).Success)
                ' Strength changes from 0.135 to 0.14.
                SqlValue($"UPDATE dbo.product SET productstrength = 0.14 WHERE productcode = '{sku}' RETURNING productid")

                ' Refresh and Calc run again after the change. The update flag they set is what
                ' the assertion reads.
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute().Success)
                Assert.True(RENNONOR.DataLayer.WooCommerceExport_Calc.Execute().Success)

                Assert.Equal(True, SqlValue($"SELECT isupdate FROM dbo.woocommerceexport_product WHERE sku = '{sku}'"))
            Finally
                ' Cleanup as elsewhere: off the list, then the export and import rows for this SKU
                ' removed.
                SqlValue($"UPDATE dbo.product SET iswebalways = false WHERE productcode = '{sku}' RETURNING productid")
                SqlValue($"DELETE FROM dbo.woocommerceexport_product WHERE sku = '{sku}' RETURNING productid")
                SqlValue($"DELETE FROM dbo.woocommerceimport_product WHERE sku = '{sku}' RETURNING woocommerceproductid")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AnImportedShopOrderIsSoldByTheShopsUserTotalsWhatTheShopTookAndItsReceiptPaysIt()
            Open()
            Try
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                ' A product with an export row priced 19.99 and listed, so the import can match
                ' the order line's SKU to it.
                SqlValue($"WITH p AS (INSERT INTO dbo.product (productname, producttypeid, vattypeid, isactive) VALUES ('{sku}', 1, 1, true) RETURNING productid) " &
                         $"INSERT INTO dbo.woocommerceexport_product (productid, isbonded, sku, name, regularprice, status, taxstatus, isweb) " &
                         $"SELECT productid, false, '{sku}', '{sku}', 19.99, 'publish', 'taxable', true FROM p RETURNING exportproductid")

                ' 2 x 19.99 with the tax included, and 4.95 delivery with its tax: the shop took 44.93.
                Using web As New Net.WebClient()
                    ' The order is posted to the fixture's shop as JSON: 2 items totalling 33.32
                    ' plus 6.66 tax (39.98, twice 19.99), and delivery of 4.13 plus 0.82 tax
                    ' (4.95). 39.98 plus 4.95 is 44.93.
                    web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                    web.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                    web.UploadString(SHOPURL & "orders", $"{{""status"":""processing"",""transaction_id"":""{sku}"",""shipping_lines"":[{{""method_title"":""Flat rate"",""total"":""4.13"",""total_tax"":""0.82""}}]," &
                        $"""billing"":{{""first_name"":""Test"",""last_name"":""{sku}"",""email"":""{sku}@example.com""}},""shipping"":{{}}," &
                        $"""line_items"":[{{""sku"":""{sku}"",""quantity"":2,""total"":""33.32"",""total_tax"":""6.66""}}]}}")
                End Using

                ' The import job brings the order in from the shop.
                Run(172) ' Woo Commerce Sales Order Import

                ' The order is found through its receipt's transaction ID, which the test set to
                ' the SKU. The LEFT JOIN keeps the row even when no seller is set.
                Dim order = RENNONOR.DataLayer.ExecuteSqlSelect($"SELECT s.nettotalincvat, s.outstandingreceiptamt, u.userinitials FROM dbo.salesorder s " &
                                                                $"JOIN dbo.clientreceipt r ON r.salesorderid = s.salesorderid LEFT JOIN dbo.dbuser u ON u.dbuserid = s.salebyuid " &
                                                                $"WHERE r.woocommercetransactionid = '{sku}'")
                Assert.True(order.IsSingleRow, order.ExtendedErrorMessage)
                ' The order total must equal what the shop took, 44.93. An outstanding amount of 0
                ' means the receipt pays all of it.
                Assert.Equal(44.93D, order.Data.Rows(0).Field(Of Decimal)(0))
                Assert.Equal(0D, order.Data.Rows(0).Field(Of Decimal)(1))
                ' Sold by the shop's user, so that its Main Details can be saved.
                Assert.Equal("WEB", order.Data.Rows(0).Field(Of String)(2))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AShopOrderWithAnUnknownSkuIsImportedWithItsKnownLinesAndTheUnknownOneLogged()
            Open()
            Try
                ' Only this SKU is known. The second line below uses "X" plus the SKU, which no
                ' product has.
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                SqlValue($"WITH p AS (INSERT INTO dbo.product (productname, producttypeid, vattypeid, isactive) VALUES ('{sku}', 1, 1, true) RETURNING productid) " &
                         $"INSERT INTO dbo.woocommerceexport_product (productid, isbonded, sku, name, regularprice, status, taxstatus, isweb) " &
                         $"SELECT productid, false, '{sku}', '{sku}', 12, 'publish', 'taxable', true FROM p RETURNING exportproductid")

                Using web As New Net.WebClient()
                    web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                    web.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                    ' Each line is 10.00 plus 2.00 tax. The second line carries a name, so the
                    ' import log can report it.
                    web.UploadString(SHOPURL & "orders", $"{{""status"":""processing"",""transaction_id"":""{sku}"",""billing"":{{""first_name"":""Test"",""last_name"":""{sku}"",""email"":""{sku}@example.com""}},""shipping"":{{}}," &
                        $"""line_items"":[{{""sku"":""{sku}"",""quantity"":1,""total"":""10.00"",""total_tax"":""2.00""}},{{""sku"":""X{sku}"",""name"":""Unknown {sku}"",""quantity"":1,""total"":""10.00"",""total_tax"":""2.00""}}]}}")
                End Using

                ' Two runs, because the order stays to be retried. The retry must not add the
                ' known line a second time.
                Run(172) ' Woo Commerce Sales Order Import
                Run(172) ' the next run retries the order

                ' The order holds the known line once, and the import log names the unknown one.
                Assert.Equal("1|true", SqlValue($"SELECT (SELECT count(*) FROM dbo.salesorderline l WHERE l.salesorderid = s.salesorderid) || '|' || " &
                                                $"(g.errormessage LIKE '%''Unknown {sku}'' is not a recognized Product%') FROM dbo.salesorder s " &
                                                $"JOIN dbo.clientreceipt r ON r.salesorderid = s.salesorderid JOIN dbo.woocommerceimport_log g ON g.salesorderwoocommerceid = s.woocommerceid " &
                                                $"WHERE r.woocommercetransactionid = '{sku}'"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ACustomerSentToSageIsNotSentAgainAfterAnImport()
            Open()
            Try
                ' "Test Client " plus hex digits, cut to 24 characters, so the client name is
                ' unique to this run.
                Dim name As String = $"Test Client {Guid.NewGuid():N}".Substring(0, 24)
                Dim saved = RENNONOR.DataLayer.Client.Save(Nothing, Nothing, name, Nothing, Nothing, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                           Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing)
                Assert.True(saved.Success, saved.ExtendedErrorMessage)
                ' The database function gives the account reference used to find the client in the
                ' accounts data.
                Dim accountRef = CStr(SqlValue($"SELECT dbo.fn_sage_clientref({saved.ReturnValue})"))
                ' Fills the customer export staging before the export job runs.
                Assert.True(RENNONOR.DataLayer.Sage_PopulateExportCustomer.Execute().Success)

                Run(31) ' Sage Export sends it
                Run(32) ' Sage Import reads it back and stages what is still to send

                ' The imported customer must hold the name sent.
                Assert.Equal(name, SqlValue($"SELECT name FROM dbo.sage_importcustomer WHERE account_ref = '{accountRef}'"))
                ' After the import has staged what is still to send, the account reference must
                ' not be among the staged customers.
                Dim staged = RENNONOR.DataLayer.Sage_ExportCustomer.Get()
                Assert.True(staged.Success, staged.ExtendedErrorMessage)
                Assert.DoesNotContain(accountRef, staged.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(Silos.Sage_ExportCustomer.Fields.ACCOUNT_REF)))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AShopOrderRetriedWithALineThatFailedBeforeIsPaidInFullByItsReceipt()
            Open()
            Try
                Dim sku As String = $"T{Guid.NewGuid():N}".Substring(0, 12)
                ' Adds a product with a listed export row priced 12 under the given code. The
                ' value SqlValue returns is discarded.
                Dim addToShop = Sub(code As String) SqlValue($"WITH p AS (INSERT INTO dbo.product (productname, producttypeid, vattypeid, isactive) VALUES ('{code}', 1, 1, true) RETURNING productid) " &
                                                             $"INSERT INTO dbo.woocommerceexport_product (productid, isbonded, sku, name, regularprice, status, taxstatus, isweb) " &
                                                             $"SELECT productid, false, '{code}', '{code}', 12, 'publish', 'taxable', true FROM p RETURNING exportproductid")
                addToShop(sku)
                Using web As New Net.WebClient()
                    web.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("ck_quavira:cs_quavira"))
                    web.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                    ' The second line's SKU ("X" plus the SKU) has no product yet when the order
                    ' is first imported.
                    web.UploadString(SHOPURL & "orders", $"{{""status"":""processing"",""transaction_id"":""{sku}"",""billing"":{{""first_name"":""Test"",""last_name"":""{sku}"",""email"":""{sku}@example.com""}},""shipping"":{{}}," &
                        $"""line_items"":[{{""sku"":""{sku}"",""quantity"":1,""total"":""10.00"",""total_tax"":""2.00""}},{{""sku"":""X{sku}"",""name"":""Later {sku}"",""quantity"":1,""total"":""10.00"",""total_tax"":""2.00""}}]}}")
                End Using

                Run(172) ' Woo Commerce Sales Order Import: the second line's product is not known yet
                ' The missing product is added between the runs, so the retry can add the second
                ' line.
                addToShop("X" & sku)
                Run(172) ' the next run retries the order and adds the second line

                ' Both lines, 24.00, and the receipt of 24.00 the shop took pays all of it.
                Assert.Equal("2|0.00", SqlValue($"SELECT (SELECT count(*) FROM dbo.salesorderline l WHERE l.salesorderid = s.salesorderid) || '|' || s.outstandingreceiptamt::numeric(10, 2) " &
                                                $"FROM dbo.salesorder s JOIN dbo.clientreceipt r ON r.salesorderid = s.salesorderid WHERE r.woocommercetransactionid = '{sku}'"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AReceiptThatFailedOnceIsPostedToSageOnlyOnceWhenItGoesThrough()
            Open()
            Try
                Dim name As String = $"Test Client {Guid.NewGuid():N}".Substring(0, 24)
                Dim saved = RENNONOR.DataLayer.Client.Save(Nothing, Nothing, name, Nothing, Nothing, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                           Nothing, Nothing, Nothing, True, True, False, Nothing, Nothing, Nothing, False, Nothing, Nothing)
                Assert.True(saved.Success, saved.ExtendedErrorMessage)
                ' A receipt of 15 for the new client, not a payment, timed now.
                Dim receiptID = SqlValue($"INSERT INTO dbo.clientreceipt (clientid, ispayment, receiptamt, receiptdatetime) " &
                                         $"VALUES ({saved.ReturnValue}, false, 15, LOCALTIMESTAMP) RETURNING clientreceiptid")
                ' The quick sync stages the receipt for export.
                Run(33) ' Sage Quick Sync stages the receipt
                ' As an earlier export left it when Sage did not have the account yet.
                SqlValue($"UPDATE dbo.sage_exporttransaction SET errortext = 'Sage returned false performing the update' WHERE clientreceiptid = {receiptID} RETURNING id")

                ' The first export run must post the receipt once. The second must find none of it
                ' left to post.
                Run(31) ' Sage Export sends the account and posts the receipt
                Run(31) ' the next export has nothing of it left to post

                ' count(*) comes back as a 64-bit integer, so the expected value is 1L. Exactly
                ' one posted transaction of type 3 must carry the reference "CR" plus the receipt
                ' ID.
                Assert.Equal(1L, SqlValue($"SELECT count(*) FROM dbo.sage_importtransaction WHERE internal_ref = 'CR{receiptID}' AND type = 3"))
                ' No export row of the receipt may remain once it has been posted.
                Assert.Equal(0L, SqlValue($"SELECT count(*) FROM dbo.sage_exporttransaction WHERE clientreceiptid = {receiptID}"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ASuppliersCreditNoteIsPostedToSageAsAPurchaseCredit()
            Open()
            Try
                ' "CN-" plus hex digits, cut to 15 characters, is the invoice number used to find
                ' the posting.
                Dim invoiceNo As String = $"CN-{Guid.NewGuid():N}".Substring(0, 15)
                Dim supplierID = SqlValue($"INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('Test Supplier {invoiceNo}', true, 1) RETURNING supplierid")
                ' All three amounts are negative for a credit note, and -30 plus -6 is -36.
                Dim saved = RENNONOR.DataLayer.SupplierInvoice.Save(1, Date.Today, Nothing, invoiceNo, Nothing, supplierID, -30D, -36D, -6D)
                Assert.True(saved.Success, saved.ExtendedErrorMessage)
                Run(33) ' Sage Quick Sync stages it
                Run(31) ' Sage Export sends the supplier and posts it

                ' Exactly one transaction of type 7 must be posted under this invoice reference.
                Assert.Equal(1L, SqlValue($"SELECT count(*) FROM dbo.sage_importtransaction WHERE inv_ref = '{invoiceNo}' AND type = 7"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ASupplierSentToSageHasItsTermsAsTermsAndNoFax()
            Open()
            Try
                ' A new active supplier in currency 1, with no terms or fax set here.
                Dim supplierID = SqlValue($"INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('Test Supplier {Guid.NewGuid():N}', true, 1) RETURNING supplierid")
                Run(33) ' Sage Quick Sync stages it
                Run(31) ' Sage Export sends it
                Run(32) ' Sage Import reads it back as Sage has it

                ' Terms must read "30 days", and the fax must be empty, with NULL turned into an
                ' empty string by coalesce.
                Assert.Equal("30 days|", SqlValue($"SELECT terms || '|' || coalesce(fax, '') FROM dbo.sage_importsupplier WHERE account_ref = dbo.fn_sage_supplierref({supplierID})"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ASupplierWithBankDetailsSentToSageIsNotSentAgainAfterAnImport()
            Open()
            Try
                ' The supplier carries a bank name, account number and sort code as well.
                Dim supplierID = SqlValue($"INSERT INTO dbo.supplier (suppliername, isactive, currencyid, bankname, bankaccountno, banksortcode) " &
                                          $"VALUES ('Test Supplier {Guid.NewGuid():N}', true, 1, 'Test Bank', '12345678', '30-00-01') RETURNING supplierid")
                Run(33) ' Sage Quick Sync stages it
                Run(31) ' Sage Export sends it
                Run(32) ' Sage Import reads it back and stages what is still to send

                ' After the import no account export row may remain for the supplier, so it is not
                ' sent again.
                Assert.Equal(0L, SqlValue($"SELECT count(*) FROM dbo.sage_exportaccount WHERE supplierid = {supplierID}"))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AForeignSupplierInvoiceReachesSageWithItsForeignNetAndVat()
            Open()
            Try
                Dim invoiceNo As String = $"FX-{Guid.NewGuid():N}".Substring(0, 15)
                ' The supplier is in currency 2, so the invoice is in a foreign currency.
                Dim supplierID = SqlValue($"INSERT INTO dbo.supplier (suppliername, isactive, currencyid) VALUES ('Test Supplier {invoiceNo}', true, 2) RETURNING supplierid")
                ' Net 115 plus VAT 23 is 138.
                Dim saved = RENNONOR.DataLayer.SupplierInvoice.Save(2, Date.Today, Nothing, invoiceNo, Nothing, supplierID, 115D, 138D, 23D)
                Assert.True(saved.Success, saved.ExtendedErrorMessage)
                Run(33) ' Sage Quick Sync stages it
                Run(31) ' Sage Export sends the supplier and posts it

                Dim headers As New DataSet()
                ' Reads the transaction headers file from the fixture's copy of the company, in
                ' the folder named by the configured company name.
                headers.ReadXml(IO.Path.Combine(_own.Folder, "sage", CStr(SqlValue("SELECT sagecompanyname FROM dbo.config")), "HEADER.xml"))
                ' Single throws unless exactly one header has this invoice reference.
                Dim header = headers.Tables(0).AsEnumerable().Single(Function(r) r.Field(Of String)("INV_REF") = invoiceNo)
                ' The foreign net and tax must be 115 and 23, as saved.
                Assert.Equal("115|23", $"{header("FOREIGN_NET_AMOUNT")}|{header("FOREIGN_TAX_AMOUNT")}")
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' The shop and Sage company that ShopAndSageJobTests work on, so that nothing they add stays where the
    ''' program looks (/tmp/quavira/woocommerce-shop.json, /var/lib/quavira/sage): a shop stand-in of their own
    ''' (stubs/WooCommerceShop/start on a free port, its store in a folder of their own) and a copy of the Sage
    ''' starter company (stubs/Sage50/seed) in that folder. While they run, the database's WooCommerce remote
    ''' server and Sage application path name these; Dispose puts the database's own back, stops that shop
    ''' and removes the folder.
    ''' </summary>
    Public Class OwnShopAndSage
        Implements IDisposable

        ''' <summary>
        ''' Unique to this fixture instance and set before the constructor runs. It holds the shop's
        ''' data, log and pid files and the company copy.
        ''' </summary>
        Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), $"quavira-tests-{Guid.NewGuid():N}")
        Public ReadOnly ShopUrl As String
        Public ReadOnly ShopData As String
        ''' <summary>
        ''' Process ID of the shop, read from the file its start script writes. Dispose stops that
        ''' process.
        ''' </summary>
        Private ReadOnly _shopPid As Integer
        ''' <summary>
        ''' The server name and accounts path the database held before. Dispose puts them back.
        ''' </summary>
        Private ReadOnly _programShopUrl As String
        Private ReadOnly _programSagePath As String

        Public Sub New()
            ' Walks up from the test binaries' folder until the shop's start script is found.
            ' TrimEnd is needed because the base directory ends in a separator, and
            ' GetDirectoryName would otherwise return the same folder.
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until IO.File.Exists(IO.Path.Combine(root, "stubs/WooCommerceShop/start"))
                root = IO.Path.GetDirectoryName(root.TrimEnd("/"c))
            Loop
            ' Binding port 0 lets the system pick a free port. The listener is stopped straight
            ' away so the shop can take that port.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
            listener.Stop()
            ShopUrl = $"http://localhost:{port}/wp-json/wc/v3/"
            ShopData = IO.Path.Combine(Folder, "woocommerce-shop.json")

            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                ' The import leaves out the shop orders whose ids its log holds, from whichever shop: this shop's ids start
                ' above them all and above a million, out of the way of the program's shop.
                Dim program = RENNONOR.DataLayer.ExecuteSqlSelect("SELECT r.servername, c.sageapplicationpath, c.sagecompanyname, " &
                                                                  "greatest(1000000, (SELECT max(salesorderwoocommerceid) FROM dbo.woocommerceimport_log)) + 1 " &
                                                                  "FROM dbo.config c JOIN dbo.remoteserver r ON r.remoteserverid = c.woocommerceremoteserverid")
                ' Exactly one config row joined to its remote server is required.
                Assert.True(program.IsSingleRow, program.ExtendedErrorMessage)
                _programShopUrl = program.Data.Rows(0).Field(Of String)(0)
                _programSagePath = program.Data.Rows(0).Field(Of String)(1)

                IO.Directory.CreateDirectory(Folder)
                ' Seeds the shop's data file with only the next order ID.
                IO.File.WriteAllText(ShopData, $"{{""next_id"": {program.Data.Rows(0)(3)}}}")
                ' The start script is run through bash without the shell, so the environment
                ' variables set below reach it.
                Dim start As New Diagnostics.ProcessStartInfo("bash", $"""{root}/stubs/WooCommerceShop/start""") With {.UseShellExecute = False}
                start.EnvironmentVariables("WOOCOMMERCESHOP_LISTEN") = $"127.0.0.1:{port}"
                start.EnvironmentVariables("WOOCOMMERCESHOP_DATA") = ShopData
                start.EnvironmentVariables("QUAVIRA_RUN") = Folder
                ' The script is waited for to exit and a non-zero code throws. The shop itself
                ' keeps running as a separate process whose ID the script writes to the folder.
                Using shop = Diagnostics.Process.Start(start)
                    shop.WaitForExit()
                    If shop.ExitCode <> 0 Then Throw New InvalidOperationException($"The tests' shop stand-in did not start; see {Folder}/woocommerceshop.log")
                End Using
                ' The shop's process ID, read now for Dispose.
                _shopPid = CInt(IO.File.ReadAllText(IO.Path.Combine(Folder, "woocommerceshop.pid")).Trim())

                ' The company copy lives in a folder named after the configured company, under the
                ' folder the database is pointed at.
                Dim company = IO.Path.Combine(Folder, "sage", program.Data.Rows(0).Field(Of String)(2))
                IO.Directory.CreateDirectory(company)
                For Each file In IO.Directory.GetFiles(IO.Path.Combine(root, "stubs/Sage50/seed/QUAVIRA"))
                    IO.File.Copy(file, IO.Path.Combine(company, IO.Path.GetFileName(file)))
                Next
                ' Only from here do the database's settings point at this fixture's shop and
                ' company. Any failure before this leaves them as they were.
                PointDatabaseAt(ShopUrl, IO.Path.Combine(Folder, "sage"))
            Finally
                ' The connection is closed even when a step fails. A failure still propagates and
                ' stops the fixture from being created.
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        ''' <summary>
        ''' One statement: the CTE updates the remote server row that config points to, and config's
        ''' path is updated only when that update matched a row. IsSingleRow requires exactly one
        ''' config row to come back.
        ''' </summary>
        Private Shared Sub PointDatabaseAt(shopUrl As String, sagePath As String)
            Dim result = RENNONOR.DataLayer.ExecuteSqlSelect($"WITH r AS (UPDATE dbo.remoteserver SET servername = '{shopUrl}' WHERE remoteserverid = (SELECT woocommerceremoteserverid FROM dbo.config) RETURNING remoteserverid) " &
                                                             $"UPDATE dbo.config SET sageapplicationpath = '{sagePath}' WHERE EXISTS (SELECT 1 FROM r) RETURNING sageapplicationpath")
            Assert.True(result.IsSingleRow, result.ExtendedErrorMessage)
        End Sub

        ''' <summary>
        ''' Puts the database's own settings back first. Finally then closes the connection, deletes
        ''' the folder and stops the shop even when the restore fails.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                PointDatabaseAt(_programShopUrl, _programSagePath)
            Finally
                RENNONOR.DataLayer.CloseConn()
                ' The recursive delete also removes the company copy and the shop's files.
                IO.Directory.Delete(Folder, True)
                ' GetProcessById throws when the shop has already exited.
                Diagnostics.Process.GetProcessById(_shopPid).Kill()
            End Try
        End Sub

    End Class

End Namespace
