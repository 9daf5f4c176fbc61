' Wires the dialog's save, cancel and field-change events to BusinessLogic handlers, so it must be
' built after Fields and BusinessLogic exist.
Namespace SalesOrderLine_Dispatch.Editor
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' Only the dispatch quantity, notes and stock location have change handlers here;
                ' the other text boxes get none.
                AddHandler .Fields.DispatchQtyTextBox.TextChanged, AddressOf .BusinessLogic.DispatchQtyTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.DefaultDispatchStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultDispatchStockLocationIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class
End Namespace
