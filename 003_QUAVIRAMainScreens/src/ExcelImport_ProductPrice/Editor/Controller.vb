' Attaches the business logic's save and cancel handlers to the buttons' Click events, so Fields
' and BusinessLogic must already exist.
Namespace ExcelImport_ProductPrice.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With
    End Sub
End Class
End Namespace
