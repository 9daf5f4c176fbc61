Namespace Client.List
  Public Class Controller

    ''' <summary>
    ''' Routes each screen control's events to the matching handler on the configuration's
    ''' BusinessLogic. The controller keeps no reference to the configuration, so all behaviour
    ''' lives in BusinessLogic. AddHandler does not check for existing subscriptions, so
    ''' constructing a second Controller for the same Fields would make every event run its handler
    ''' twice.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Text and selection changes go to their own per-field handlers; they are separate from
        ' actually applying the filter, which only the Filter button path does.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        ' Pressing Enter in the search box or in any of the three filter combo boxes runs the same
        ' handler as the Filter button, so a filter can be applied without leaving the field.
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Of the filter check boxes, only the active one has its toggle routed to a handler in
        ' this constructor.
        AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
      End With
    End Sub

  End Class
End Namespace
