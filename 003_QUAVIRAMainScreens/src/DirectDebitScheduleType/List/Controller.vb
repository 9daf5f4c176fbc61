Namespace DirectDebitScheduleType.List
''' <summary>
''' The read-only grid raises nothing the screen handles; the constructor wires no handler.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)
    End Sub

End Class
End Namespace
