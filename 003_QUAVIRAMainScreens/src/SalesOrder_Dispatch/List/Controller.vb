' Connects the list screen's grid and filter-panel control events to BusinessLogic handlers and
' keeps no state of its own. Every filter input sends EnterKeyPressed to FilterButton_Click, so
' pressing Enter in any filter acts like clicking the filter button. The constructor reads
' config.Fields and config.BusinessLogic, so both must exist before a Controller is created.
' Handlers are only ever added here, so a second Controller on the same Fields would run each
' handler twice.
Imports QUAVIRA.Main.Screens.SalesOrder_Dispatch.Maintenance
Imports QUAVIRA.Main.SalesOrderDispatch

Namespace SalesOrder_Dispatch.List

    Public Class Controller

        ''' <summary>
        ''' Every handler is taken from the configuration's own BusinessLogic, so events reach the
        ''' same instance that Configuration exposes.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                ' Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                ' Double-clicks on parent rows and on child rows go to separate handlers.
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

                ' Filter Panel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Filter Panel ComboBoxes
                AddHandler .Fields.DispatchLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLocationIDFilterComboBox_SelectedValueChanged
                ' Enter in this combo box applies the filters instead of only changing the
                ' selection.
                AddHandler .Fields.DispatchLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DeliveryLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.DeliveryLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSaleLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DeliveryMethodIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryMethodIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.DeliveryMethodIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel Autocomplete
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                ' The client selector's text and its lookup button have separate handlers, so
                ' typing and picking are handled apart.
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Filter Panel MaskedTextBoxes
                AddHandler .Fields.SalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_TextChanged
                ' Each text or date input handles both edits and Leave, so leaving the field is
                ' handled apart from each edit.
                AddHandler .Fields.SalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_Leave
                AddHandler .Fields.SalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Filter Panel DateTimePicker
                AddHandler .Fields.ScheduledFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.ScheduledFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ScheduledFromDateFilterDatePicker_Leave
                AddHandler .Fields.ScheduledFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The "to" date picker repeats the "from" picker's wiring with its own handlers.
                AddHandler .Fields.ScheduledToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.ScheduledToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ScheduledToDateFilterDatePicker_Leave
                AddHandler .Fields.ScheduledToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With

        End Sub

    End Class
End Namespace
