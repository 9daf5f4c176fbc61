Imports System.Windows.Forms

Namespace ClientReceipt.List
''' <summary>
''' Wires every field event to its BusinessLogic handler. Configuration creates this only once, so
''' re-initialising never attaches handlers twice.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' The constructor does all of its work here and keeps no reference to config, so each delegate
    ''' is bound to the BusinessLogic instance present at this moment; replacing
    ''' config.BusinessLogic or config.Fields later leaves the old objects wired.
    ''' </summary>
    Sub New(config As Configuration)

        ' Requires config.Fields and config.BusinessLogic to exist already; Configuration builds
        ' both before this.
        With config

            ' Nothing here detaches these handlers, so they stay attached for the controls'
            ' lifetime.
            AddHandler .Fields.AddClientReceiptButton.Click, AddressOf .BusinessLogic.ADDCLIENTRECEIPTBUTTON_Click
            AddHandler .Fields.AddClientPaymentButton.Click, AddressOf .BusinessLogic.ADDCLIENTPAYMENTBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            ' The grid exposes two events, one for a button inside a row and one for
            ' double-clicking a row, and each goes to its own handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            ' The client selector has a separate button whose Click is handled apart from the
            ' selector's TextChanged.
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            ' Pressing Enter in any filter control runs the same handler as the Filter button, so
            ' Enter applies the filter.
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Combo box filters react to SelectedValueChanged rather than text edits, so typing
            ' alone does not reach this handler.
            AddHandler .Fields.PaymentMethodIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodIDFilterComboBox_SelectedValueChanged
            ' Here FilterButton_Click receives the combo box as sender, not the Filter button, so
            ' that handler cannot rely on sender being a button.
            AddHandler .Fields.PaymentMethodIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.VoucherNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.VoucherNoFilterTextBox_TextChanged
            ' Voucher number and both date pickers also handle Leave, in addition to their change
            ' events.
            AddHandler .Fields.VoucherNoFilterTextBox.Leave, AddressOf .BusinessLogic.VoucherNoFilterTextBox_Leave
            AddHandler .Fields.VoucherNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' A date change can raise ValueChanged and later Leave, so one edit may run both date
            ' handlers.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each of the two agency check boxes has its own ToggleStateChanged handler, and
            ' neither gets an Enter-key handler.
            AddHandler .Fields.IsWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWWAgencyFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsNotWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotWWAgencyFilterCheckBox_ToggleStateChanged

        End With

    End Sub

End Class
End Namespace
