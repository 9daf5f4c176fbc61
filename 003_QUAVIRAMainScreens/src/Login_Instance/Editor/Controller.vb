' Wires the Login screen's button clicks and input change events to the matching BusinessLogic
' handlers. Its constructor reads the configuration's Fields and BusinessLogic, so both must exist
' first, as Configuration.Initialise ensures.
Imports CloudStreet.WinForms.Interfaces

Namespace Login_Instance.Editor

Public Class Controller

    Public Sub New(config As Configuration)

        With config
            ' The Save, Cancel and reset buttons route straight to their click handlers.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_PasswordResetButton.Click, AddressOf .BusinessLogic.Main_PasswordResetButton_Click

            AddHandler .Fields.PasswordNameTextBox.TextChanged, AddressOf .BusinessLogic.PasswordNameTextBox_TextChanged
            AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
            AddHandler .Fields.AppInstanceComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AppInstanceComboBox_SelectedValueChanged
            
        End With

    End Sub
    
End Class
                               
End Namespace
