Imports Sage50Helper

''' <summary>
''' Rules of the Sage bridge that the SageImport and SageExport jobs rest on. The tests run in a
''' 64-bit Mono, where Sage50APIHelper refuses to open Sage at all.
''' </summary>
Public Class Sage50APIHelperTests

    <Fact>
    Public Sub OpenConnectionRefusesA64BitProcessAndIssuesNoKey()
        Dim result = Sage50APIHelper.OpenConnection("/nowhere", "Company", "MANAGER", "")

        Assert.Equal("An error occurred while initialising Sage: Sage Helper is incompatible with a 64 Bit Process", result.CriticalErrorMessage)
        Assert.Null(result.Key)
    End Sub

    <Fact>
    Public Sub ACallWithAnotherKeyIsRefusedAndLeavesLastActivity()
        Dim before = Sage50APIHelper.LastActivity

        Dim result = Sage50APIHelper.GetCustomers("stale")

        Assert.Equal("Invalid security key", result.CriticalErrorMessage)
        Assert.Null(result.Data)
        Assert.Equal(before, Sage50APIHelper.LastActivity)
    End Sub

End Class
