' Connects the filter panel and export controls of the list screen to handler methods on the
' configuration's BusinessLogic when constructed. It reads Fields and BusinessLogic from the
' configuration, so both must already exist. Configuration.Initialise creates them first.
Namespace CombinedBrokingReport.List
Public Class Controller
  Sub New(ByVal config As Configuration)
    With config
      ' Export is the one button outside the filter panel that gets a handler here.
      AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
      AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
      ' Pressing Enter in any filter control runs the same handler as the Filter button, so a
      ' filter can be applied straight from the keyboard.
      AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
      AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.VintageFilterTextBox.TextChanged, AddressOf .BusinessLogic.VintageFilterTextBox_TextChanged
      ' The vintage box is the only filter with a Leave handler as well as TextChanged.
      AddHandler .Fields.VintageFilterTextBox.Leave, AddressOf .BusinessLogic.VintageFilterTextBox_Leave
      AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterRegionIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With
  End Sub

End Class
End Namespace
