Namespace ClientPriceGroupPrice.Details
  ''' <summary>
  ''' Subscribes BusinessLogic handlers to the field controls' events in its constructor and keeps
  ''' no state of its own. Each construction adds another subscription to every event, which is why
  ''' Configuration creates it only once.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)
      ' Needs config.Fields and config.BusinessLogic already created, since every handler address
      ' and event source is read from them here.
      With config
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
        AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        ' The Filter button and the Enter key in each filter input all route to the same
        ' FilterButton_Click. The filter inputs are the search text box, both combo boxes, the
        ' product selector and both strength boxes.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
        ' Text and selection changes go to separate per-field handlers, distinct from the shared
        ' filter action.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceGroupIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
        AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
        AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
        AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The strength boxes also handle Leave as well as TextChanged, so leaving either box
        ' reaches its own handler.
        AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
        AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        ' The grid's cancel button is wired to CancelButton_Click. Configuration's
        ' IsCancelButtonActive checks the active control's name against "CancelButton".
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' Focus leaving the grid is handled by Grid_Leave, in addition to the grid's change, cell
        ' and click events wired above.
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      End With
    End Sub

  End Class
End Namespace
