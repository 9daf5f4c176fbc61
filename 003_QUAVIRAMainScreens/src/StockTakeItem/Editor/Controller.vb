' Connects the editor's controls to handler methods on the configuration's BusinessLogic object:
' the save and cancel buttons, the actual quantity text box, and the product and stock location
' combo boxes.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes

Namespace StockTakeItem.Editor

    Public Class Controller

#Region "Methods"

        ''' <summary>
        ''' All wiring happens once, in this constructor, and no handler is removed here. Building a
        ''' second controller on the same configuration would subscribe each handler again, so every
        ''' event would run it twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config

                ' Assign Button Handlers
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Assign TextBox Handlers
                AddHandler .Fields.ActualItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ActualItemQtyTextBox_TextChanged

                ' Assign ComboBox Handlers
                AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
                AddHandler .Fields.StockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDComboBox_SelectedValueChanged

            End With

        End Sub

#End Region

    End Class

End Namespace
