' Connects the screen's controls to BusinessLogic handlers in its constructor and keeps no state
' of its own. Configuration.Initialise builds it once, after Fields and BusinessLogic exist, since
' it reads both through the configuration. Handlers are added with AddHandler and none are removed
' here, so each Controller built for the same controls adds another subscription and each event
' would then run its handler once more.
Namespace Supplier.Details
    Public Class Controller

#Region "New"

        ''' <summary>
        ''' Runs while the configuration is initialising, so Fields and BusinessLogic must already
        ''' be set on config.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                'Tab Strip.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                'Main Tab.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The Main and Contact cancel buttons share one handler, so cancelling behaves the
                ' same on both tabs.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Contact Tab.
                AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
                AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' The delete button has one handler, whichever tab is showing.
                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click

                AddHandler .Fields.Contact_AddContact_SupplierButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACT_SUPPLIERBUTTON_Click

                AddHandler .Fields.ContactLog_AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click

                'Contact Grid.
                AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
                ' The Contact grid raises six events, including change and cell-value events,
                ' while the ContactLog grid below raises only button clicks and row double-clicks.
                AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
                AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
                AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
                AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
                AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick

                'ContactLog Grid.
                AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
                AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick

                'Non-Grid Controls.
                AddHandler .Fields.AWRSCodeTextBox.TextChanged, AddressOf .BusinessLogic.AWRSCodeTextBox_TextChanged
                AddHandler .Fields.BankAccountNoTextBox.TextChanged, AddressOf .BusinessLogic.BankAccountNoTextBox_TextChanged
                AddHandler .Fields.BankAddressTextBox.TextChanged, AddressOf .BusinessLogic.BankAddressTextBox_TextChanged
                AddHandler .Fields.BankNameTextBox.TextChanged, AddressOf .BusinessLogic.BankNameTextBox_TextChanged
                AddHandler .Fields.BankSortCodeTextBox.TextChanged, AddressOf .BusinessLogic.BankSortCodeTextBox_TextChanged
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                ' The selector's button has its own Click handler, apart from the selector's
                ' TextChanged handler above.
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.OperationCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OperationCountryIDComboBox_SelectedValueChanged
                AddHandler .Fields.SupplierNameTextBox.TextChanged, AddressOf .BusinessLogic.SupplierNameTextBox_TextChanged
                AddHandler .Fields.SupplierShortNameTextBox.TextChanged, AddressOf .BusinessLogic.SupplierShortNameTextBox_TextChanged
                AddHandler .Fields.SupplierTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.VATCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VATCountryIDComboBox_SelectedValueChanged
                AddHandler .Fields.VATNoTextBox.TextChanged, AddressOf .BusinessLogic.VATNoTextBox_TextChanged
            End With

        End Sub

#End Region

    End Class
End Namespace
