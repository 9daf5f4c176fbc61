' Wires the editor's controls to BusinessLogic handlers once, inside the constructor, so it must
' be built after Configuration has created Fields and BusinessLogic. StockQtyTextBox is cast to
' MaskedTextBox(Of Decimal) to reach its TextChanged event, while the other controls' events are
' attached directly.
Imports CloudStreet.WinForms.Controls.TextBoxes

Namespace Stock_Add.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
      AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
      AddHandler CType(.Fields.StockQtyTextBox, MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
      AddHandler .Fields.StockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDComboBox_SelectedValueChanged
      End With
    End Sub
  End Class
End Namespace
