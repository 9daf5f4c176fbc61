Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' Result columns come back typed as the silos read them (a column read as another type ends the
''' screen with "Specified cast is not valid"), through the SQL Server stand-in and the database.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class ColumnTypeTests

    <Fact>
    Public Sub AClientsContactLogIsFilteredOnItsClient()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            Dim subject = "Column types " & Guid.NewGuid.ToString("N")
            Dim saved = RENNONOR.DataLayer.ContactLog_Client.Save(Nothing, Nothing, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, "Test", "Notes", subject)
            Assert.True(saved.Success, saved.ExtendedErrorMessage)

            Dim log = RENNONOR.DataLayer.ContactLog.Get(1, Nothing, Nothing)

            Assert.True(log.Success, log.ExtendedErrorMessage)
            Assert.Contains(log.Data.AsEnumerable, Function(r) r.Field(Of String)(Silos.ContactLog.Fields.SUBJECT) = subject)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
