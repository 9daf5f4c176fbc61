' Connects the client details screen's controls to handler methods on a separate business logic
' object, so the controller holds no screen behaviour of its own. The constructor takes both the
' controls (config.Fields) and the handler object (config.BusinessLogic) from one configuration,
' and each AddHandler binds a delegate to the business logic instance present at that moment.
' Control then flows from a control's event straight into business logic. The controller keeps no
' reference to config, so the wiring lives only in the controls' event lists.
Namespace Client.Details
''' <summary>
''' Creating an instance is what performs the wiring. Constructing a second controller over the same
''' fields would attach every handler again, making each one fire twice per event.
''' </summary>
Public Class Controller

#Region " Constructors "

    ''' <summary>
    ''' config, its Fields and BusinessLogic, and every control named below must be non-Nothing. Any
    ''' Nothing raises NullReferenceException partway through, leaving the handlers attached before
    ''' it in place.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' Each .BusinessLogic below is read when its AddressOf runs, so replacing
        ' config.BusinessLogic later does not redirect handlers that are already attached.
        With config
            ' Handle events here
            ' This is done in the Business Logic class as we may have access to Business Logic methods that those events can use

            ' Module level events (tabs)
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            ' Module level events (main save / cancel)
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' The same CancelButton_Click handler is attached to the main, account details and
            ' contact cancel buttons, so changing it changes all three cancel paths at once.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Account Details
            AddHandler .Fields.AccountDetailsSaveButton.Click, AddressOf .BusinessLogic.AccountDetailsSaveButton_Click
            AddHandler .Fields.AccountDetailsCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Contact
            AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
            AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Buttons
            AddHandler .Fields.AddClientButton.Click, AddressOf .BusinessLogic.ADDCLIENTBUTTON_Click
            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.ViewSalesOrderLine_SalesAnalysisButton.Click, AddressOf .BusinessLogic.VIEWSALESORDERLINE_SALESANALYSISBUTTON_Click
            AddHandler .Fields.Address_AddAddress_ClientButton.Click, AddressOf .BusinessLogic.ADDRESS_ADDADDRESS_CLIENTBUTTON_Click
            AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
            AddHandler .Fields.ContactLog_AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON_Click

            ' Grids
            AddHandler .Fields.AddressGrid.ButtonClick, AddressOf .BusinessLogic.AddressGrid_ButtonClick
            ' The address grid and the contact log grid get only button-click and row double-click
            ' handlers. The contact grid below also gets change, cell, focus-loss and single-click
            ' handlers.
            AddHandler .Fields.AddressGrid.RowDoubleClick, AddressOf .BusinessLogic.AddressGrid_RowDoubleClick
            AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
            AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
            ' Leave is reached through System.Windows.Forms.Control. If the grid object is not a
            ' Control, DirectCast throws InvalidCastException and construction stops here.
            AddHandler DirectCast(.Fields.ContactGrid, System.Windows.Forms.Control).Leave, AddressOf .BusinessLogic.ContactGrid_Leave
            AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
            AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
            AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick
            AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
            AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick

            ' Contact Menu
            AddHandler .Fields.Contact_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Contact_IsActiveFilterCheckBox_ToggleStateChanged

            ' Main Page - Non Tab Fields
            AddHandler .Fields.ClientNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientNameTextBox_TextChanged
            AddHandler .Fields.ClientPriceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceGroupIDComboBox_SelectedValueChanged
            ' Text boxes are wired through TextChanged, so their handlers run on every change to
            ' the text rather than once when the field is left.
            AddHandler .Fields.ClientShortNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientShortNameTextBox_TextChanged
            AddHandler .Fields.ClientTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.IsWWAgencyCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWWAgencyCheckBox_ToggleStateChanged
            AddHandler .Fields.MainPhoneTextBox.TextChanged, AddressOf .BusinessLogic.MainPhoneTextBox_TextChanged

            ' Main Page - Credit & Discounts
            AddHandler .Fields.AccountManagerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDComboBox_SelectedValueChanged
            ' The credit days boxes are cast to MaskedTextBox(Of Integer), while the credit limit,
            ' margin and discount boxes are cast to MaskedTextBox(Of Decimal). A control whose
            ' actual type parameter differs makes DirectCast throw InvalidCastException during
            ' construction.
            AddHandler DirectCast(.Fields.CreditDaysTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Integer)).TextChanged, AddressOf .BusinessLogic.CreditDaysTextBox_TextChanged
            AddHandler DirectCast(.Fields.CreditDaysGraceTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Integer)).TextChanged, AddressOf .BusinessLogic.CreditDaysGraceTextBox_TextChanged
            AddHandler .Fields.CreditFromTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CreditFromTypeIDComboBox_SelectedValueChanged
            ' Both credit limit fields share the Decimal masked type, while the two credit days
            ' fields above use Integer. Changing a field's numeric type means changing its cast
            ' here too.
            AddHandler DirectCast(.Fields.CreditLimitTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.CreditLimitTextBox_TextChanged
            AddHandler DirectCast(.Fields.CreditLimitGraceTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.CreditLimitGraceTextBox_TextChanged
            AddHandler .Fields.DefaultDeliveryMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultDeliveryMethodIDComboBox_SelectedValueChanged
            AddHandler DirectCast(.Fields.DefaultMarginTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.DefaultMarginTextBox_TextChanged
            AddHandler .Fields.DeliveryDayOfWeekIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryDayOfWeekIDComboBox_SelectedValueChanged
            AddHandler .Fields.DirectDebitScheduleTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DirectDebitScheduleTypeIDComboBox_SelectedValueChanged
            AddHandler DirectCast(.Fields.DiscPercentTextBox, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.DiscPercentTextBox_TextChanged

            ' Main Page - Flag Fields
            AddHandler .Fields.IsAllowedSalesCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllowedSalesCheckBox_ToggleStateChanged
            ' The flag check boxes use ToggleStateChanged, like IsActive and IsWWAgency above and
            ' the contact active filter.
            AddHandler .Fields.IsSentStatementsCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSentStatementsCheckBox_ToggleStateChanged

            ' Main Page - Notes Fields
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.PickListAndDispatchNotesTextBox.TextChanged, AddressOf .BusinessLogic.PickListAndDispatchNotesTextBox_TextChanged
            ' VATNoTextBox sits under the notes heading but is wired like the other text boxes,
            ' with its own TextChanged handler.
            AddHandler .Fields.VATNoTextBox.TextChanged, AddressOf .BusinessLogic.VATNoTextBox_TextChanged
        End With
    End Sub

#End Region

End Class
End Namespace
