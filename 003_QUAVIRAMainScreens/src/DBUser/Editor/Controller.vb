' Connects the editor's buttons, text boxes, combo boxes and check boxes to their BusinessLogic
' handlers, all inside the constructor. It needs Configuration.Fields and
' Configuration.BusinessLogic to exist already, which Initialise ensures by creating them first.
Namespace DBUser.Editor
	Public Class Controller

		''' <summary>
		''' Each delegate is bound to the BusinessLogic instance present now, so replacing that
		''' object later would not redirect these events. Labels get no handlers.
		''' </summary>
		Public Sub New(config As Configuration)
			With config
				'Button Click Event
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				'ComboBox SelectedValueChanged Event
				AddHandler .Fields.CurrentLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrentLocationIDComboBox_SelectedValueChanged

				'TextBox TextChanged Event
				AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged

				AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged

				'CheckBox ToggleStateChanged Event
				AddHandler .Fields.IsAccountManagerCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAccountManagerCheckBox_ToggleStateChanged

				'CheckBox ToggleStateChanged Event
				AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

				'TextBox TextChanged Event
				AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged

				'TextBox TextChanged Event
				AddHandler .Fields.UserInitialsTextBox.TextChanged, AddressOf .BusinessLogic.UserInitialsTextBox_TextChanged

				'TextBox TextChanged Event
				AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged

				'ComboBox SelectedValueChanged Event
				AddHandler .Fields.UserRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDComboBox_SelectedValueChanged
			End With
		End Sub
	End Class
End Namespace
