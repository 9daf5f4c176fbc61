Namespace PurchaseOrderLine_StockReturn.Editor
    ''' <summary>
    ''' Attaches every event handler. Configuration creates this once, so each handler is attached
    ''' only one time.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Both config.Fields and config.BusinessLogic must already be set when this runs, because
        ''' each handler is bound to the control and BusinessLogic instances they hold at that
        ''' moment, and controls swapped in later stay unwired.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditPurchaseOrderLine_RotationNoButton.Click, AddressOf .BusinessLogic.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click
                ' TextChanged is raised on every change to the text, so these handlers run on each
                ' edit and not only when saving.
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.ReturnQtyTextBox.TextChanged, AddressOf .BusinessLogic.ReturnQtyTextBox_TextChanged
                AddHandler .Fields.ReturnStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnStockLocationIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class
End Namespace
