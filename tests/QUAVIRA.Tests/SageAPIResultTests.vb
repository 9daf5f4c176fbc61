Imports Sage50Helper

''' <summary>
''' The Sage jobs read a call's outcome through SageAPIResult.IsCriticalError.
''' </summary>
Public Class SageAPIResultTests

    <Fact>
    Public Sub OnlyAMessageWithTextMakesACriticalError()
        Assert.False(New SageAPIResult().IsCriticalError)
        Assert.False(New SageAPIResult(String.Empty).IsCriticalError)
        Assert.True(New SageAPIResult("Invalid security key").IsCriticalError)
    End Sub

End Class
