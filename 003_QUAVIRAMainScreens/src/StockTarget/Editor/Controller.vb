Namespace StockTarget.Editor

    ''' <summary>
    ''' Connects the editor's buttons, combo boxes and text boxes to handlers on
    ''' config.BusinessLogic; the class holds no state, so the wiring done here is its whole effect.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Handlers are added once for each Controller. Initialise creates only one Controller, so
        ''' no handler is attached twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            ' Every control is read from config.Fields, so Fields and its controls must already
            ' exist; a Nothing there throws here.
            With config

                'Wire-up events here
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' SelectedValueChanged also fires when the value or data source is set in code,
                ' not only on user selection.
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                ' TextChanged fires on each keystroke, so both quantity handlers run on partial
                ' input.
                AddHandler .Fields.MaxQtyTextBox.TextChanged, AddressOf .BusinessLogic.MaxQtyTextBox_TextChanged
                AddHandler .Fields.MinQtyTextBox.TextChanged, AddressOf .BusinessLogic.MinQtyTextBox_TextChanged
                AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
                AddHandler .Fields.DefaultStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultStockLocationIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
