Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' A sign-in as MainForm.PerformLogin makes it, as the seeded administrator, through the SQL Server
''' stand-in and the database (both started by ./start --services).
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class LoginSessionTests

    <Fact>
    Public Sub ASignInLeavesItsLoginSession()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            Dim dbUserID = RENNONOR.DataLayer.DBUser_ByUserName.Get("admin").Data.Rows(0).Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID)
            Dim before = RENNONOR.DataLayer.LoginSession.Get(dbUserID).RowCount

            Dim login = RENNONOR.DataLayer.Login.Execute()

            Assert.True(login.Success, login.ExtendedErrorMessage)
            Dim sessions = RENNONOR.DataLayer.LoginSession.Get(dbUserID)
            Assert.Equal(before + 1, sessions.RowCount)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
