Namespace ErrorLog.Editor
''' <summary>
''' Wires the Close button of the error log dialog.
''' </summary>
Public Class Controller

  Public Sub New(ByVal config As Configuration)
    AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
  End Sub

End Class
End Namespace
