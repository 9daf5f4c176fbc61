Namespace ContactLog_Client.Editor
	''' <summary>
	''' Wires each control event to its BusinessLogic handler. Needs Fields and BusinessLogic built
	''' first; Initialise creates one Controller, so each handler is attached once.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Each AddressOf reads config.BusinessLogic when the delegate is created, so these
		''' handlers stay bound to the instance present now. Replacing BusinessLogic afterwards
		''' would leave them calling the old one.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				' The complete button is wired by Click, like Save, Cancel and Delete.
				AddHandler .Fields.Main_CompleteContactLogButton.Click, AddressOf .BusinessLogic.Main_CompleteContactLogButton_Click
				' Combo boxes use SelectedValueChanged, date pickers use ValueChanged and text
				' boxes use TextChanged, each routed to a handler named after its field.
				AddHandler .Fields.ActionByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDComboBox_SelectedValueChanged
				AddHandler .Fields.ActionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActionDateDatePicker_ValueChanged
				AddHandler .Fields.ActionPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDComboBox_SelectedValueChanged
				AddHandler .Fields.AddedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDComboBox_SelectedValueChanged
				AddHandler .Fields.AddedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateTimeDateTimePicker_ValueChanged
				AddHandler .Fields.CompletedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompletedByUIDComboBox_SelectedValueChanged
				AddHandler .Fields.CompletedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged
				AddHandler .Fields.ContactNameTextBox.TextChanged, AddressOf .BusinessLogic.ContactNameTextBox_TextChanged
				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
				AddHandler .Fields.SubjectTextBox.TextChanged, AddressOf .BusinessLogic.SubjectTextBox_TextChanged
				' The ActionDate and CompletedDateTime pickers each get a second handler on
				' Validated. WinForms raises Validated after the control passes validation as
				' focus leaves it, so these two react both to each value change and on leaving.
				AddHandler .Fields.ActionDateDatePicker.Validated, AddressOf .BusinessLogic.ActionDateDatePicker_Validated
				AddHandler .Fields.CompletedDateTimeDateTimePicker.Validated, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_Validated
			End With
		End Sub

	End Class
End Namespace
