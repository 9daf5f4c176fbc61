Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Depots, till reconciliations and the geo tree as their screens save and read them, through the
''' SQL Server stand-in and the database. Each test adds its own depot or region.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class AdminFunctionTests

    ''' <summary>
    ''' Each test opens its own connection under the admin login and closes it in its Finally. If
    ''' opening fails, the assertion message carries the connection's error text.
    ''' </summary>
    Private Shared Sub OpenAsAdmin()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
    End Sub

    ''' <summary>A new shop, without bins or till reconciliations.</summary>
    Private Shared Function NewShop() As Integer
        ' An eight-character suffix from a new GUID keeps shop names distinct between runs.
        ' ReturnValue is taken as the new location's ID, and the assertion before it reports the
        ' extended error if the save fails.
        Dim saved = RENNONOR.DataLayer.Location.Save(Nothing, Nothing, Nothing, Nothing, True, Nothing, "Test shop " & Guid.NewGuid.ToString("N").Substring(0, 8), Constants.Enums.LocationType.Shop, Nothing, Nothing, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Return saved.ReturnValue
    End Function

    <Fact>
    Public Sub StockLocationsOfferANewShopWithoutBins()
        OpenAsAdmin()
        Try
            Dim shopID = NewShop()

            ' The new shop must appear among the rows returned for these flags, matched on
            ' LOCATIONID. Because the ID is read as a nullable integer, a row without an ID
            ' compares as no match instead of throwing.
            Dim depots = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)

            Assert.True(depots.Success, depots.ExtendedErrorMessage)
            Assert.Contains(depots.Data.AsEnumerable, Function(r) r.Field(Of Integer?)(Silos.Location_SimpleList.Fields.LOCATIONID) = shopID)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ATillReconciliationComputesAsItsScreen()
        OpenAsAdmin()
        Try
            ' TillReconciliation_Add opens a reconciliation for a fresh shop. Its ReturnValue is
            ' the reconciliation ID, which Save takes as its last argument and Get as its only
            ' one.
            Dim added = RENNONOR.DataLayer.TillReconciliation_Add.Execute(NewShop(), Nothing)
            Assert.True(added.Success, added.ExtendedErrorMessage)
            ' Only the second and third arguments carry amounts, 120 and 20. The figures read back
            ' below are worked out by the database from these, not passed in.
            Dim saved = RENNONOR.DataLayer.TillReconciliation.Save(Nothing, 120D, 20D, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, added.ReturnValue)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            Dim till = RENNONOR.DataLayer.TillReconciliation.Get(added.ReturnValue)

            ' No opening balance, receipts or spending: nothing expected, 120 over, and 100 left after banking 20.
            Assert.Equal(0D, CDec(till.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHEXPECTEDBALANCE)))
            ' Worked through: 120 counted minus 0 expected gives a write-off of 120, and 120 minus
            ' the 20 banked leaves a float of 100.
            Assert.Equal(120D, CDec(till.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHWRITEOFF)))
            Assert.Equal(100D, CDec(till.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHFLOATBALANCE)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ATillReconciliationIsNotConfirmedWithoutItsRequiredFields()
        OpenAsAdmin()
        Try
            Dim added = RENNONOR.DataLayer.TillReconciliation_Add.Execute(NewShop(), Nothing)
            Assert.True(added.Success, added.ExtendedErrorMessage)

            ' Confirming straight after adding, with nothing saved, must fail database validation.
            ' The text is read through UserErrorMessage and must name the missing closing balance.
            Dim confirmed = RENNONOR.DataLayer.TillReconciliation_Confirm.Execute(added.ReturnValue)

            Assert.Equal(Constants.Enums.ErrorType.SQLValidation, confirmed.ErrorTypeID)
            Assert.Contains("Actual Closing Balance is required", confirmed.UserErrorMessage())
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ATillReconciliationLeavesOutTheReceiptsThePreviousOneReconciled()
        OpenAsAdmin()
        Try
            Dim shopID = NewShop()
            Dim first = RENNONOR.DataLayer.TillReconciliation_Add.Execute(shopID, Nothing)
            Assert.True(first.Success, first.ExtendedErrorMessage)
            ' A receipt of 10 is saved for the shop while the first reconciliation is still open.
            Dim receipt = RENNONOR.DataLayer.ClientReceipt.Save(1, Nothing, False, shopID, 2, 10D, Nothing, Nothing, Nothing, Nothing)
            Assert.True(receipt.Success, receipt.ExtendedErrorMessage)
            ' Saving 10 as the first amount and then confirming closes the first reconciliation
            ' before the second one is opened.
            Assert.True(RENNONOR.DataLayer.TillReconciliation.Save(10D, 0D, 0D, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, first.ReturnValue).Success)
            Dim confirmed = RENNONOR.DataLayer.TillReconciliation_Confirm.Execute(first.ReturnValue)
            Assert.True(confirmed.Success, confirmed.ExtendedErrorMessage)

            ' The second reconciliation for the same shop must not count the receipt that the
            ' first one already confirmed.
            Dim second = RENNONOR.DataLayer.TillReconciliation_Add.Execute(shopID, Nothing)
            Assert.True(second.Success, second.ExtendedErrorMessage)
            Dim till = RENNONOR.DataLayer.TillReconciliation.Get(second.ReturnValue)

            ' The card receipt was taken while the first was open: it is the first's, not the second's.
            Assert.Equal(0D, CDec(till.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CARDRECEIPTS)))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheTillReconciliationListGivesItsTotalsAsAmounts()
        OpenAsAdmin()
        Try
            Dim shopID = NewShop()
            Dim added = RENNONOR.DataLayer.TillReconciliation_Add.Execute(shopID, Nothing)
            Assert.True(added.Success, added.ExtendedErrorMessage)
            ' The receipt of 12.50 goes to the shop whose reconciliation is open. The list is then
            ' filtered by that shop's ID, its third argument.
            Assert.True(RENNONOR.DataLayer.ClientReceipt.Save(1, Nothing, False, shopID, 1, 12.5D, Nothing, Nothing, Nothing, Nothing).Success)

            Dim list = RENNONOR.DataLayer.TillReconciliation_List.Get(Nothing, Nothing, shopID)

            ' The expected value is cast to Decimal? so that both sides of Assert.Equal have the
            ' same type.
            Assert.Equal(CType(12.5D, Decimal?), list.GetSingleValue(Of Decimal?)(Silos.TillReconciliation_List.Fields.TOTALRECEIPTS))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AChildlessRegionKeepsItsChildRegionType()
        OpenAsAdmin()
        Try
            ' The region is saved with type 2 and has no parent or children. Another test gives
            ' type 3 to a child saved under a type-2 region.
            Dim saved = RENNONOR.DataLayer.Region.Save(Nothing, Nothing, Nothing, "Test continent " & Guid.NewGuid.ToString("N").Substring(0, 8), 2)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            ' The refresh runs on its own, with no arguments. After it, the new childless region
            ' must still report child region type 3.
            Dim refreshed = RENNONOR.DataLayer.ChildRegion_Refresh.Execute
            Assert.True(refreshed.Success, refreshed.ExtendedErrorMessage)

            Assert.Equal(3, RENNONOR.DataLayer.Region.Get(Nothing, Nothing, saved.ReturnValue).GetSingleValue(Of Integer?)(Silos.Region.Fields.CHILDREGIONTYPEID))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ATitleIsSavedAndDeletedAsColoursAre()
        OpenAsAdmin()
        Try
            ' The name is unique to this run. Get must list the new ID with exactly this name, and
            ' once Delete has run the ID must be gone.
            Dim name = "docs Title " & Guid.NewGuid.ToString("N").Substring(0, 8)
            Dim saved = RENNONOR.DataLayer.Title.Save(Nothing, name)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)
            Assert.Contains(RENNONOR.DataLayer.Title.Get().Data.AsEnumerable, Function(r) r.Field(Of Integer?)(Silos.Title.Fields.TITLEID) = saved.ReturnValue AndAlso r.Field(Of String)(Silos.Title.Fields.TITLENAME) = name)

            Dim deleted = RENNONOR.DataLayer.Title.Delete(saved.ReturnValue)
            Assert.True(deleted.Success, deleted.ExtendedErrorMessage)
            Assert.DoesNotContain(RENNONOR.DataLayer.Title.Get().Data.AsEnumerable, Function(r) r.Field(Of Integer?)(Silos.Title.Fields.TITLEID) = saved.ReturnValue)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AVarietyThatIsAnothersParentIsNotDeleted()
        OpenAsAdmin()
        Try
            ' The parent's ReturnValue is used without checking it. Saving the child with the
            ' parent's ID as its first argument is what makes the later delete of the parent fail.
            Dim parentID = RENNONOR.DataLayer.Variety.Save(Nothing, Nothing, "Test variety " & Guid.NewGuid.ToString("N").Substring(0, 8)).ReturnValue
            Assert.True(RENNONOR.DataLayer.Variety.Save(parentID, Nothing, "Test variety " & Guid.NewGuid.ToString("N").Substring(0, 8)).Success)

            Dim deleted = RENNONOR.DataLayer.Variety.Delete(parentID)

            Assert.Equal(Constants.Enums.ErrorType.SQLValidation, deleted.ErrorTypeID)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ARegionThatIsAnothersParentIsNotDeleted()
        OpenAsAdmin()
        Try
            Dim parentID = RENNONOR.DataLayer.Region.Save(Nothing, Nothing, Nothing, "Test continent " & Guid.NewGuid.ToString("N").Substring(0, 8), 2).ReturnValue
            Assert.True(RENNONOR.DataLayer.Region.Save(parentID, Nothing, Nothing, "Test country " & Guid.NewGuid.ToString("N").Substring(0, 8), 3).Success)

            ' Deleting a region that still has a child must come back as a validation error, not
            ' as success or any other error type.
            Dim deleted = RENNONOR.DataLayer.Region.Delete(parentID)

            Assert.Equal(Constants.Enums.ErrorType.SQLValidation, deleted.ErrorTypeID)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AProceduresValidationMessageIsGivenOnce()
        OpenAsAdmin()
        Try
            ' A title of a single space counts as missing. The message is compared whole, so a
            ' procedure that gave its validation text twice would fail the equality.
            Dim saved = RENNONOR.DataLayer.Title.Save(Nothing, " ")

            Assert.Equal(Constants.Enums.ErrorType.SQLValidation, saved.ErrorTypeID)
            Assert.Equal("*Title is required", saved.ErrorMessage)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ASubCategoryCountsOnlyTheProductsInIt()
        OpenAsAdmin()
        Try
            ' The category gets two subcategories, and a single product is placed only in Crianza.
            Dim categoryID = RENNONOR.DataLayer.ProductCategory.Save(Nothing, "Test category " & Guid.NewGuid.ToString("N").Substring(0, 8), 1).ReturnValue
            Dim crianzaID = RENNONOR.DataLayer.ProductSubCategory.Save(categoryID, Nothing, "Crianza").ReturnValue
            Dim reservaID = RENNONOR.DataLayer.ProductSubCategory.Save(categoryID, Nothing, "Reserva").ReturnValue
            Dim product = RENNONOR.DataLayer.Product.Save(Nothing, True, Nothing, categoryID, Nothing, Nothing, "Test crianza " & Guid.NewGuid.ToString("N").Substring(0, 8), Nothing, crianzaID, 1, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.True(product.Success, product.ExtendedErrorMessage)

            Dim list = RENNONOR.DataLayer.ProductSubCategory.Get(categoryID)

            ' Each row becomes its name, a space and its active product count, and the rows are
            ' joined with "|". The expected string also fixes Crianza's row before Reserva's, and
            ' a null count would come out empty.
            Assert.Equal("Crianza 1|Reserva 0", String.Join("|", list.Data.AsEnumerable.Select(Function(r) r.Field(Of String)(Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME) & " " & r.Field(Of Integer?)(Silos.ProductSubCategory.Fields.ACTIVEPRODUCTCOUNT))))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub ErrorsOnlyLeavesOutValidationMessages()
        OpenAsAdmin()
        Try
            ' The result of this failing save is ignored. The save is only there so that today's
            ' error log holds a validation entry.
            RENNONOR.DataLayer.Title.Save(Nothing, " ")

            Dim validations = RENNONOR.DataLayer.ErrorLog.Get(DateFrom:=Date.Today, ErrorTypeID:=Constants.Enums.ErrorType.SQLValidation)
            Assert.NotEmpty(validations.Data.Rows)
            ' The same filter with IsError set to True must return no rows, so validation entries
            ' are not marked as errors.
            Dim errorsOnly = RENNONOR.DataLayer.ErrorLog.Get(DateFrom:=Date.Today, ErrorTypeID:=Constants.Enums.ErrorType.SQLValidation, IsError:=True)
            Assert.Empty(errorsOnly.Data.Rows)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
