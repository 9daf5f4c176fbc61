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
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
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
            Dim added = RENNONOR.DataLayer.ExecuteSqlSelect("INSERT INTO product (productname) VALUES ('Label test Rioja'), ('Label test Claret') RETURNING productid")
            Assert.True(added.Success, added.ExtendedErrorMessage)
            Dim chosen = added.Data.Rows(0).Field(Of Integer)(0)
            Dim other = added.Data.Rows(1).Field(Of Integer)(0)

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

    Private Function LabelListIDs() As List(Of Integer)
        Dim labels = RENNONOR.DataLayer.Product_LabelList.Get()
        Assert.True(labels.Success, labels.ExtendedErrorMessage)
        Return labels.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(Silos.Product_LabelList.Fields.PRODUCTID)).ToList()
    End Function

End Class
