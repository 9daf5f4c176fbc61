Namespace Contact.Editor
	''' <summary>
	''' Wires each control event to its BusinessLogic handler. Needs Fields and BusinessLogic built
	''' first; Initialise creates one Controller, so each handler is attached once.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Each AddressOf below reads config.BusinessLogic at the moment the delegate is made.
		''' Every handler therefore stays bound to the instance that exists here, and a later
		''' replacement of BusinessLogic would leave these events calling the old one.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				' The three buttons use Click. The cancel field is MainCancelButton, but its
				' handler is named CancelButton_Click.
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				' Each text box sends TextChanged to its own handler, one per field, so a field
				' added to Fields also needs its own line here.
				AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
				AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
				AddHandler .Fields.HomePhoneTextBox.TextChanged, AddressOf .BusinessLogic.HomePhoneTextBox_TextChanged
				' Check boxes use ToggleStateChanged and the title combo box uses
				' SelectedValueChanged, so those handlers follow state or selection changes rather
				' than text edits.
				AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
				AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
				AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
				AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
				AddHandler .Fields.PositionTextBox.TextChanged, AddressOf .BusinessLogic.PositionTextBox_TextChanged
				AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged
				AddHandler .Fields.IsInvoiceContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceContactCheckBox_ToggleStateChanged
				AddHandler .Fields.IsKeyContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsKeyContactCheckBox_ToggleStateChanged
				AddHandler .Fields.IsStatementContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStatementContactCheckBox_ToggleStateChanged
			End With
		End Sub

	End Class
End Namespace
