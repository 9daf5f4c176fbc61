Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' What the documents read, as the seeded administrator, through the SQL Server stand-in and the
''' database (both started by ./start --services): the e-mail servers a depot's sender comes from, and
''' the products of the label report.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class DocumentTests

    <Fact>
    Public Sub ARemoteServerListOfOneTypeHoldsOnlyThatType()
        RENNONOR.DataLayer = New AppDBService()
        ' Opens as the seeded administrator, whose database login is the app namespace plus
        ' "_admin". On failure the assertion shows the connection's own error.
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            ' No ID and the Email type select every e-mail server. IDs are read as Integer and
            ' cast to the enum for comparison: MainEmail must be present, and SecurityWebService,
            ' a server of another type, must be absent.
            Dim mailServers = RENNONOR.DataLayer.RemoteServer.Get(Nothing, Constants.Enums.RemoteServerType.Email)
            Assert.True(mailServers.Success, mailServers.ExtendedErrorMessage)
            Dim ids = mailServers.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.RemoteServer.Fields.REMOTESERVERID)).ToList()
            Assert.Contains(Constants.Enums.RemoteServer.MainEmail, ids.Cast(Of Constants.Enums.RemoteServer)())
            Assert.DoesNotContain(Constants.Enums.RemoteServer.SecurityWebService, ids.Cast(Of Constants.Enums.RemoteServer)())
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub TheLabelListHoldsTheUsersSelectionsOnly()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            ' Two new products come back through RETURNING. The first ID is selected for the user,
            ' and the second is never selected, so it serves as a control that the list is not
            ' just every product.
            Dim added = RENNONOR.DataLayer.ExecuteSqlSelect("INSERT INTO product (productname) VALUES ('Label test Rioja'), ('Label test Claret') RETURNING productid")
            Assert.True(added.Success, added.ExtendedErrorMessage)
            Dim chosen = added.Data.Rows(0).Field(Of Integer)(0)
            Dim other = added.Data.Rows(1).Field(Of Integer)(0)

            ' With True the product joins the user's selections. The call with False below takes
            ' it out again, and the list must then lose it.
            Dim selected = RENNONOR.DataLayer.DBUserProduct_Add.Execute(chosen, True)
            Assert.True(selected.Success, selected.ExtendedErrorMessage)
            Dim ids = LabelListIDs()
            Assert.Contains(chosen, ids)
            Assert.DoesNotContain(other, ids)

            RENNONOR.DataLayer.DBUserProduct_Add.Execute(chosen, False)
            Assert.DoesNotContain(chosen, LabelListIDs())
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the label list afresh on each call and returns only its product IDs, so a test can
    ''' check membership before and after a change.
    ''' </summary>
    Private Function LabelListIDs() As List(Of Integer)
        Dim labels = RENNONOR.DataLayer.Product_LabelList.Get()
        Assert.True(labels.Success, labels.ExtendedErrorMessage)
        Return labels.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.Product_LabelList.Fields.PRODUCTID)).ToList()
    End Function

    <Fact>
    Public Sub TheRetailStockListCountsTheUsersDepotOutOfOtherDutyPaid()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        ' The administrator's ID and current location are read before the Try, so the Finally can
        ' put the location back.
        Dim adminID = RENNONOR.DataLayer.DBUser_ByUserName.Get("admin").GetSingleValue(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID)
        Dim formerLocationID = RENNONOR.DataLayer.DBUser.Get(adminID, False).GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID)
        Try
            ' 12 duty paid at the user's depot (Unit, 3), which the list shows in its own column.
            Assert.True(RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute(3, adminID).Success)
            Dim added = RENNONOR.DataLayer.ExecuteSqlSelect("INSERT INTO product (productname, isactive) VALUES ('Retail stock test', true) RETURNING productid")
            Assert.True(added.Success, added.ExtendedErrorMessage)
            Dim productID = added.Data.Rows(0).Field(Of Integer)(0)
            ' Twelve units of stock type 1 are put on the lowest stock location of location 3, the
            ' depot the user was just moved to.
            Assert.True(RENNONOR.DataLayer.ExecuteSqlSelect($"INSERT INTO currentstock (productid, stocklocationid, stocktypeid, stockqty) SELECT {productID}, min(stocklocationid), 1, 12 FROM stocklocation WHERE locationid = 3 RETURNING currentstockid").Success)

            Dim row = RENNONOR.DataLayer.Movement_RetailStock.Get(ProductID:=productID).Data.Rows(0)
            ' All 12 appear in the unit column and none in the other-duty-paid column, so the
            ' depot's own stock is not counted as another depot's.
            Assert.Equal(12D, row.Field(Of Decimal)(Silos.Movement_RetailStock.Fields.UNITNETSTOCKQTY))
            Assert.Equal(0D, row.Field(Of Decimal)(Silos.Movement_RetailStock.Fields.OTHERDUTYPAIDNETSTOCKQTY))
        Finally
            ' Restores the location read at the start, even if that was Nothing and even if an
            ' assertion failed.
            RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute(formerLocationID, adminID)
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
