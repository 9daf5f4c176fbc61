Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace Jobs

    ''' <summary>
    ''' Job alerts, statements and passwords go out through EmailHelper and remote server 1, the SMTP
    ''' catcher that ./start --services runs (its maildir is /tmp/quavira/mail).
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class EmailTests

        <Fact>
        Public Sub AnEmailReachesTheMailServer()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                Dim subject = "Test " & Guid.NewGuid().ToString("N")
                Dim email As New EmailHelper() With {.Subject = subject, .Body = "Hello"}
                email.AddRecipient("alerts@quavira.example")

                Dim result = email.Send()

                Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
                Assert.Contains(IO.Directory.GetFiles("/tmp/quavira/mail/new"), Function(f) IO.File.ReadAllText(f).Contains(subject))
            Finally
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

    End Class

End Namespace
