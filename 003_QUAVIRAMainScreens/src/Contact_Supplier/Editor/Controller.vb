Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace Contact_Supplier.Editor

	''' <summary>
	''' Connects each control event to its BusinessLogic handler. Note that MainDeleteButton and
	''' MainCancelButton map to DeleteButton_Click and CancelButton_Click.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Expects config.Fields and config.BusinessLogic to exist already. Each new Controller
		''' adds another set of handlers.
		''' </summary>
		Public Sub New(config as Configuration)

			' Connects the supplier-contact editor's three buttons, text boxes, check boxes and
			' title combo box to handler methods on config.BusinessLogic, so the editor reacts to
			' clicks and edits once a Controller is built. All wiring happens in the constructor,
			' so the controls must exist before this runs.
			With config

				' AddressOf binds each delegate to the BusinessLogic instance held at this moment,
				' so reassigning config.BusinessLogic later leaves these subscriptions on the old
				' object.
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				' Text boxes subscribe to TextChanged, so each handler runs on every text change
				' rather than once when editing finishes.
				AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
				AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
				AddHandler .Fields.HomePhoneTextBox.TextChanged, AddressOf .BusinessLogic.HomePhoneTextBox_TextChanged
				' The three check boxes report through ToggleStateChanged rather than Click.
				AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
				AddHandler .Fields.IsKeyContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsKeyContactCheckBox_ToggleStateChanged
				AddHandler .Fields.IsPOContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPOContactCheckBox_ToggleStateChanged
				AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
				AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
				AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
				AddHandler .Fields.PositionTextBox.TextChanged, AddressOf .BusinessLogic.PositionTextBox_TextChanged
				' The title is followed through SelectedValueChanged, so the handler reacts to the
				' chosen value.
				AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged

			End With

		End Sub

	End Class

End Namespace
