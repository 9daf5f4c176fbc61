' Connects the editor's Delete, Save and Cancel buttons and its batch price, batch size, stock
' type, supplier and supplier quote controls to the matching BusinessLogic handlers in a single
' constructor pass. It reads Fields and BusinessLogic from the configuration, so both must exist
' before a Controller is created, and each handler is added once per Controller.
Namespace SupplierPrice.Editor

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config

                ' Main Delete
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

                ' Main Save
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                ' Main Cancel
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Control Events
                AddHandler .Fields.BatchPriceTextBox.TextChanged, AddressOf .BusinessLogic.BatchPriceTextBox_TextChanged
                AddHandler .Fields.BatchSizeTextBox.TextChanged, AddressOf .BusinessLogic.BatchSizeTextBox_TextChanged

                AddHandler .Fields.StockTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.SupplierIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierIDComboBox_SelectedValueChanged
                AddHandler .Fields.SupplierQuoteIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierQuoteIDComboBox_SelectedValueChanged


            End With

        End Sub

    End Class

End Namespace
