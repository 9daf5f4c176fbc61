' Connects the sales order detail screen's controls to the code that responds to them. For each
' button, grid, text box, date picker, selector and combo box in the configuration's Fields, one
' event is subscribed to a method on the configuration's BusinessLogic object. The controller
' keeps no state of its own. After construction, each user action on these controls goes straight
' from the control's event to BusinessLogic. Fields and BusinessLogic must both exist on the
' configuration before the controller is built. Nothing here removes the handlers, so building a
' second controller on the same configuration would run each handler twice per event.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace SalesOrder.Details
''' <summary>
''' Has no fields or other members; all its work happens once, in the constructor.
''' </summary>
Public Class Controller

#Region " Construction "

	''' <summary>
	''' Needs config, config.Fields and config.BusinessLogic to be non-null, and every referenced
	''' control to exist. If a control is Nothing, AddHandler throws NullReferenceException, and the
	''' subscriptions already made stay attached.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		With config
			' Tabs
			AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
			' Buttons
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			' The main, sales order line and delivery details cancel buttons all share
			' CancelButton_Click. Any cancel behaviour that differs by panel therefore has to come
			' from the sender argument or the current state, not from which method is called.
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			' Unlike cancel, each tab's Save button has its own handler.
			AddHandler .Fields.SalesOrderLineSaveButton.Click, AddressOf .BusinessLogic.SalesOrderLineSaveButton_Click
			AddHandler .Fields.SalesOrderLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.DeliveryDetailsSaveButton.Click, AddressOf .BusinessLogic.DeliveryDetailsSaveButton_Click
			AddHandler .Fields.DeliveryDetailsCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			' The upper-case handler names are used as they stand. VB resolves names without
			' regard to case, so the casing does not affect which method is bound.
			AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click
			AddHandler .Fields.CancelSalesOrderButton.Click, AddressOf .BusinessLogic.CancelSalesOrderButton_Click
			AddHandler .Fields.ConfirmSalesOrderButton.Click, AddressOf .BusinessLogic.ConfirmSalesOrderButton_Click
			AddHandler .Fields.EditSalesOrder_ProcessButton.Click, AddressOf .BusinessLogic.EDITSALESORDER_PROCESSBUTTON_Click
			AddHandler .Fields.AddBondedPickListButton.Click, AddressOf .BusinessLogic.ADDBONDEDPICKLISTBUTTON_Click
			AddHandler .Fields.Main_ViewClientInvoiceSummaryButton.Click, AddressOf .BusinessLogic.MAIN_VIEWCLIENTINVOICESUMMARYBUTTON_Click
			AddHandler .Fields.Main_EditSellingClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITSELLINGCLIENTBUTTON_Click
			AddHandler .Fields.Main_EditClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTBUTTON_Click
			AddHandler .Fields.Main_EditContactButton.Click, AddressOf .BusinessLogic.MAIN_EDITCONTACTBUTTON_Click
			AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
			AddHandler .Fields.Main_EditClientReceipt_BalanceButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTRECEIPT_BALANCEBUTTON_Click
			AddHandler .Fields.Main_EditBondedPickListButton.Click, AddressOf .BusinessLogic.MAIN_EDITBONDEDPICKLISTBUTTON_Click
			AddHandler .Fields.Main_AddAddressButton.Click, AddressOf .BusinessLogic.MAIN_ADDADDRESSBUTTON_Click
			AddHandler .Fields.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_ADDSALESORDERLINE_DUTYPAIDBUTTON_Click
			AddHandler .Fields.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_ADDSALESORDERLINE_GIFTVOUCHERBUTTON_Click
			AddHandler .Fields.SalesOrderCreditLine_AddSalesOrderCreditLineButton.Click, AddressOf .BusinessLogic.SALESORDERCREDITLINE_ADDSALESORDERCREDITLINEBUTTON_Click
			AddHandler .Fields.DeliveryDetails_AddContactButton.Click, AddressOf .BusinessLogic.DELIVERYDETAILS_ADDCONTACTBUTTON_Click
			AddHandler .Fields.DeliveryDetails_EditAddressButton.Click, AddressOf .BusinessLogic.DELIVERYDETAILS_EDITADDRESSBUTTON_Click
			AddHandler .Fields.DeliveryDetails_EditContactButton.Click, AddressOf .BusinessLogic.DELIVERYDETAILS_EDITCONTACTBUTTON_Click
			AddHandler .Fields.DeliveryDetails_AddAddressButton.Click, AddressOf .BusinessLogic.DELIVERYDETAILS_ADDADDRESSBUTTON_Click
			AddHandler .Fields.ClientReceiptReconciliation_AddClientReceiptButton.Click, AddressOf .BusinessLogic.CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_Click
			AddHandler .Fields.ClientReceiptReconciliation_AddClientPaymentButton.Click, AddressOf .BusinessLogic.CLIENTRECEIPTRECONCILIATION_ADDCLIENTPAYMENTBUTTON_Click
			' Grids
			AddHandler .Fields.SalesOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLineGrid_ButtonClick
			' Together with ButtonClick above, the line grid reports edits (GridChanged,
			' CellValueChanged, CellEditorInitialised), loss of focus, and single and double row
			' clicks. This lets BusinessLogic follow each stage of a cell edit.
			AddHandler .Fields.SalesOrderLineGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderLineGrid_GridChanged
			AddHandler .Fields.SalesOrderLineGrid.Leave, AddressOf .BusinessLogic.SalesOrderLineGrid_Leave
			AddHandler .Fields.SalesOrderLineGrid.CellValueChanged, AddressOf .BusinessLogic.SalesOrderLineGrid_CellValueChanged
			AddHandler .Fields.SalesOrderLineGrid.CellEditorInitialised, AddressOf .BusinessLogic.SalesOrderLineGrid_CellEditorInitialised
			AddHandler .Fields.SalesOrderLineGrid.RowClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowClick
			AddHandler .Fields.SalesOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowDoubleClick
			' The credit line grid reports only button clicks and row double-clicks, and the
			' receipt reconciliation grid only button clicks. Neither sends cell edits to
			' BusinessLogic.
			AddHandler .Fields.SalesOrderCreditLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderCreditLineGrid_ButtonClick
			AddHandler .Fields.SalesOrderCreditLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderCreditLineGrid_RowDoubleClick
			AddHandler .Fields.ClientReceiptReconciliationGrid.ButtonClick, AddressOf .BusinessLogic.ClientReceiptReconciliationGrid_ButtonClick
			' TextBoxes
			AddHandler .Fields.ClientPORefTextBox.TextChanged, AddressOf .BusinessLogic.ClientPORefTextBox_TextChanged
			' TextChanged fires on every change to the text, so these handlers run once per
			' keystroke, not once per finished entry.
			AddHandler .Fields.DefaultDiscPercentTextBox.TextChanged, AddressOf .BusinessLogic.DefaultDiscPercentTextBox_TextChanged
			AddHandler .Fields.DeliveryExcVatTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryExcVatTextBox_TextChanged
			' The two delivery cost boxes are the only text boxes here that also subscribe to
			' Validated. Validated runs after focus leaves the box and validation succeeds, which
			' gives a point to act once on the complete value.
			AddHandler .Fields.DeliveryExcVatTextBox.Validated, AddressOf .BusinessLogic.DeliveryExcVatTextBox_Validated
			AddHandler .Fields.DeliveryIncVATTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryIncVATTextBox_TextChanged
			AddHandler .Fields.DeliveryIncVATTextBox.Validated, AddressOf .BusinessLogic.DeliveryIncVATTextBox_Validated
			' DateTimePickers
			AddHandler .Fields.InvoiceDueDateDatePicker.ValueChanged, AddressOf .BusinessLogic.InvoiceDueDateDatePicker_ValueChanged
			' TextBoxSelectors
			AddHandler .Fields.SellingClientIDSelector.TextChanged, AddressOf .BusinessLogic.SellingClientIDSelector_TextChanged
			' Each client selector is wired twice: its TextChanged event for typed ids, and the
			' Click of its companion button, which is a separate control in Fields.
			AddHandler .Fields.SellingClientIDSelector_Button.Click, AddressOf .BusinessLogic.SellingClientIDSelectorButton_Click
			AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
			AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
			' ComboBoxes
			AddHandler .Fields.DispatchLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLocationIDComboBox_SelectedValueChanged
			' Each combo box reports SelectedValueChanged to a handler named after that combo box.
			AddHandler .Fields.InvoiceAddressIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceAddressIDComboBox_SelectedValueChanged
			AddHandler .Fields.OrderContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderContactIDComboBox_SelectedValueChanged
			' This block also wires the delivery name and message text boxes, the override cost
			' box and the scheduled dispatch date picker. They are mixed in with the delivery
			' combo boxes, and each goes to its same-named BusinessLogic handler.
			AddHandler .Fields.DeliveryFirstNameTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryFirstNameTextBox_TextChanged
			AddHandler .Fields.DeliveryLastNameTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryLastNameTextBox_TextChanged
			AddHandler .Fields.DeliveryMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryMethodIDComboBox_SelectedValueChanged
			AddHandler .Fields.GiftMsgTextBox.TextChanged, AddressOf .BusinessLogic.GiftMsgTextBox_TextChanged
			AddHandler .Fields.OverrideDeliveryCostTextBox.TextChanged, AddressOf .BusinessLogic.OverrideDeliveryCostTextBox_TextChanged
			AddHandler .Fields.PersonalMsgTextBox.TextChanged, AddressOf .BusinessLogic.PersonalMsgTextBox_TextChanged
			AddHandler .Fields.PickListMsgTextBox.TextChanged, AddressOf .BusinessLogic.PickListMsgTextBox_TextChanged
			AddHandler .Fields.ScheduledDispatchDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDispatchDateDatePicker_ValueChanged
			AddHandler .Fields.DeliveryAddressIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryAddressIDComboBox_SelectedValueChanged
			' The delivery address and contact combos are wired last, but the order of
			' subscription here does not decide the order in which their events fire.
			AddHandler .Fields.DeliveryContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryContactIDComboBox_SelectedValueChanged
		End With
	End Sub

#End Region
End Class
End Namespace
