' Connects the dialog's save and cancel buttons to BusinessLogic click handlers once, when it is
' constructed, and keeps no state of its own.
Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice.Editor

Namespace ExcelImport_SupplierPrice.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With
    End Sub


End Class
End Namespace
