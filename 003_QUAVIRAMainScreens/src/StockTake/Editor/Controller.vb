Namespace StockTake.Editor
  ''' <summary>
  ''' Routes the combo box and button events to BusinessLogic; it needs Fields and BusinessLogic to
  ''' be built first, and each Controller attaches the handlers once.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.LocationIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDComboBox_SelectedValueChanged
      AddHandler config.Fields.StockTakeTypeIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockTakeTypeIDComboBox_SelectedValueChanged
      AddHandler config.Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
      AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
    End Sub

  End Class
End Namespace
