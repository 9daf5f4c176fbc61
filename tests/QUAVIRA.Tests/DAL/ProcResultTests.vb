Imports QUAVIRA.Common.DAL.Framework

''' <summary>
''' Screens show a failed Save/Process through ProcResult.ErrorMessage, which drops the blank lines
''' that the server's messages begin and end with.
''' </summary>
Public Class ProcResultTests

    <Fact>
    Public Sub TheMessageShownLosesItsLeadingAndTrailingLineBreaks()
        Dim result As New ProcResult With {.ErrorMessage = vbNewLine & vbNewLine & "* Not enough stock" & vbNewLine & "* Order closed" & vbNewLine}

        Assert.Equal("* Not enough stock" & vbNewLine & "* Order closed", result.ErrorMessage)
    End Sub

End Class
