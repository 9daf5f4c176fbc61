' Connects the editor's input controls to BusinessLogic. The constructor subscribes the save,
' cancel, text, check-box and combo-box change events to the matching handlers, reaching both
' sides through the Configuration passed in. It keeps no state and removes no handlers. It needs
' Fields and BusinessLogic to exist before it is built.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace Client.Editor

	Public Class Controller

		Public Sub New(ByVal config As Configuration)

			' ClientTypeNameTextBox gets no handler here, so its changes reach no BusinessLogic
			' method through this class.
			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ClientNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientNameTextBox_TextChanged
				AddHandler .Fields.IsWWAgencyCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWWAgencyCheckBox_ToggleStateChanged
				AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
				AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
				AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
				AddHandler .Fields.CountryTextBox.TextChanged, AddressOf .BusinessLogic.CountryTextBox_TextChanged
				AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
				AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
				AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
				AddHandler .Fields.HomePhoneTextBox.TextChanged, AddressOf .BusinessLogic.HomePhoneTextBox_TextChanged
				AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
				AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
				AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
				AddHandler .Fields.PostcodeTextBox.TextChanged, AddressOf .BusinessLogic.PostcodeTextBox_TextChanged
				' The title combo reports selection changes rather than text changes, so its
				' handler follows the chosen value.
				AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged
				AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged

			End With

		End Sub '(New)

	End Class '(Controller)

End Namespace '(QUAVIRA.Main.Screens.Client.Editor)
