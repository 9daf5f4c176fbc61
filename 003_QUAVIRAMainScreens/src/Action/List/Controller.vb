Namespace Action.List
  ''' <summary>
  ''' Connects the screen's controls to their handlers on config.BusinessLogic. The class keeps no
  ''' fields, so the event subscriptions made in its constructor are its only effect.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Every control and handler is read from config.Fields and config.BusinessLogic inside the
    ''' With block, so both must be set before this runs. Reading an event of a control that is
    ''' Nothing throws a NullReferenceException. Building a second Controller on the same config
    ''' attaches each handler again, and each event would then run its handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_CLIENTBUTTON_Click
        AddHandler .Fields.AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_SUPPLIERBUTTON_Click
        ' The grid has two separate entry points: a button inside a row and a double-click on a
        ' row. Each goes to its own handler.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Each selector has a button click wired here and a TextChanged handler wired further
        ' down. Typing in the selector and pressing its button are therefore handled apart.
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
        AddHandler .Fields.ActionFilterIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionFilterIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in any filter input calls FilterButton_Click, the same handler as the
        ' Filter button. This covers this combo box, the search text box, the two user combo boxes
        ' and both selectors below.
        AddHandler .Fields.ActionFilterIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ActionByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ActionByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
        AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub

  End Class
End Namespace
