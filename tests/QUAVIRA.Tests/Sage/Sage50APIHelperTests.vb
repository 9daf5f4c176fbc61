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

    <Fact>
    Public Sub APostAfterTheConnectionIsClosedIsRefusedForItsKey()
        ' As a successful OpenConnection leaves it (this 64-bit process cannot open one): a key, and
        ' an engine and workspace, here of the Sage stand-in.
        Dim helperType = GetType(Sage50APIHelper)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        For Each name In {"_sageDataObject", "_sageWorkSpace"}
            Dim field = helperType.GetField(name, flags)
            field.SetValue(Nothing, Activator.CreateInstance(field.FieldType))
        Next
        helperType.GetField("_key", flags).SetValue(Nothing, "closedkey")
        Sage50APIHelper.CloseConnection()

        Dim result = Sage50APIHelper.PostTransaction("closedkey", New List(Of String) From {"ID", "NET_AMOUNT"}, New List(Of String) From {"1", "10"},
                                                     SageConstants.TransactionCategory.SalesInvoice)

        Assert.Equal("Invalid security key", result.CriticalErrorMessage)
    End Sub

End Class
