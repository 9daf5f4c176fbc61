Namespace PickList.List
''' <summary>
''' Wires the pick list list controls to their BusinessLogic handlers.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Every handler is attached here and none is removed, so exactly one Controller per
    ''' Configuration must exist. Configuration.Initialise guarantees this. Fields and BusinessLogic
    ''' must be fully built before this runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.AddPickListButton.Click, AddressOf .BusinessLogic.ADDPICKLISTBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' The Filter button and the Enter key in the reference, both location combos and both
            ' date pickers all route to FilterButton_Click. Pressing Enter in any of those filters
            ' therefore acts like clicking Filter; the unconfirmed check box has no Enter binding.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.PickListRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.PickListRefFilterTextBox_TextChanged
            AddHandler .Fields.PickListRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FromLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FromLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ToLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ToLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each date picker reports both ValueChanged and Leave, through separate handlers.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.IsUnconfirmedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnconfirmedFilterCheckBox_ToggleStateChanged
        End With
    End Sub

End Class
End Namespace
