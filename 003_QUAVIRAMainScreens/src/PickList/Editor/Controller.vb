Imports CloudStreet.WinForms.Helpers
Namespace PickList.Editor
''' <summary>
''' Attaches the screen's handlers once, when Initialise builds it. Fields and BusinessLogic must
''' already exist.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Each handler is bound to the BusinessLogic instance held by config, and nothing here removes
    ''' it, so building a second Controller on the same config would attach every handler again and
    ''' run each twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' The from and to location pickers go to separate handlers, one per picker.
            AddHandler .Fields.FromLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDComboBox_SelectedValueChanged
            AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            AddHandler .Fields.ToLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDComboBox_SelectedValueChanged
            ' The checkbox reports through its ToggleStateChanged event, not Click.
            AddHandler .Fields.PopulateWithSuggestionCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.PopulateWithSuggestionCheckBox_ToggleStateChanged
        End With

    End Sub
End Class
End Namespace
