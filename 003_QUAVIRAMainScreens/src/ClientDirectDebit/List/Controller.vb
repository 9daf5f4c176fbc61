Namespace ClientDirectDebit.List
  ''' <summary>
  ''' Connects each control in the configuration's field set to a handler on its business-logic
  ''' object; the controller keeps no state of its own after construction.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' All wiring happens here. Building a second controller over the same configuration would
    ''' attach every handler again, and each event would then run twice.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        ' The Filter button's handler is reused below for the Enter key on the schedule-type combo
        ' box and on both date pickers. Pressing Enter in any of them runs the same filter step as
        ' clicking Filter.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.DirectDebitScheduleTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DirectDebitScheduleTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.IsNotCreditFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotCreditFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsNotZeroFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotZeroFilterCheckBox_ToggleStateChanged
        ' The two date pickers also get Leave handlers, which fire when focus moves off the
        ' picker, separately from each value change.
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
      End With
    End Sub

  End Class
End Namespace
