' Takes the screen configuration but keeps no reference to it and does no work.
Namespace EventLog.Editor
Public Class Controller

  Public Sub New(ByVal config As Configuration)

  End Sub

End Class
End Namespace
