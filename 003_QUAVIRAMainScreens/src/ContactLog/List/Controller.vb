Namespace ContactLog.List

    ''' <summary>
    ''' Connects control events to BusinessLogic handlers. It holds no state and runs once per
    ''' Configuration.
    ''' </summary>
    Public Class Controller

#Region "Constructor"

        ''' <summary>
        ''' config must arrive with Fields and BusinessLogic already built. AddHandler on a control
        ''' that is Nothing throws a NullReferenceException, and any handlers added before it stay
        ''' attached.
        ''' </summary>
        Public Sub New(config As Configuration)

            ' Each AddressOf binds to the BusinessLogic instance read at that statement, so
            ' replacing config.BusinessLogic later leaves every control calling the old instance.
            ' No RemoveHandler is done here, so a second Controller built on the same
            ' Configuration would attach each handler again and run it twice per event.
            With config

                ' Add handlers for the controls

                AddHandler .Fields.AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_CLIENTBUTTON_Click
                ' The client and supplier add buttons go to separate handlers, so either add path
                ' can change without touching the other.
                AddHandler .Fields.AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_SUPPLIERBUTTON_Click

                ' Grid button clicks and row double-clicks are routed to different handlers.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and Expand are separate buttons with their own handlers. Which of them
                ' is shown is left to BusinessLogic, not decided here.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.AddedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateFromFilterDatePicker_ValueChanged
                ' Date pickers also react on Leave, not only on ValueChanged.
                AddHandler .Fields.AddedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedDateFromFilterDatePicker_Leave
                ' Pressing Enter in any filter runs the same handler as the Filter button, so the
                ' list can be filtered without leaving the keyboard.
                AddHandler .Fields.AddedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The to-date picker is wired the same way as the from-date picker, with
                ' ValueChanged, Leave and Enter, so a change to one set of bindings usually
                ' belongs in both.
                AddHandler .Fields.AddedDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedDateToFilterDatePicker_Leave
                AddHandler .Fields.AddedDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' TextChanged fires on every keystroke, so its handler runs once per character
                ' typed or deleted, not once per finished search term.
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Combo boxes react to SelectedValueChanged rather than to text edits.
                AddHandler .Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Client and supplier selectors react to typed text. Their separate buttons have
                ' their own click handlers.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
                AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
                AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The status and action-by combo boxes follow the same pair as the other combo
                ' boxes: a value-change handler plus Enter to run the filter.
                AddHandler .Fields.ContactLogStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactLogStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ContactLogStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ActionByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ActionByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

#End Region

    End Class

End Namespace
