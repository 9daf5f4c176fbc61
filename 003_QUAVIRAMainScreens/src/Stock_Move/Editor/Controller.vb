Namespace Stock_Move.Editor
  ''' <summary>
  ''' Attaches the four control events to BusinessLogic handlers once, at construction. It needs
  ''' config.Fields and config.BusinessLogic to be built already, which the creation order in
  ''' Initialise ensures.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.StockQtyTextBox.TextChanged, AddressOf config.BusinessLogic.StockQtyTextBox_TextChanged
      AddHandler config.Fields.ToStockLocationIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ToStockLocationIDComboBox_SelectedValueChanged
      AddHandler config.Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
      AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
    End Sub

  End Class
End Namespace
