Namespace RemoteServer.Editor
  ''' <summary>
  ''' Wires the editor's controls to their BusinessLogic handlers. It must be created after Fields
  ''' and BusinessLogic.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Handlers are attached once, when the controller is built, and nothing here removes them. The
    ''' constructor reads both .Fields and .BusinessLogic from config, so both must exist before it
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        ' Each editable control sends its value-change event to its own BusinessLogic handler. A
        ' control added to Fields needs a matching line here if its edits should reach
        ' BusinessLogic.
        AddHandler .Fields.ServerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServerTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.AdminNameTextBox.TextChanged, AddressOf .BusinessLogic.AdminNameTextBox_TextChanged
        AddHandler .Fields.ServerNameTextBox.TextChanged, AddressOf .BusinessLogic.ServerNameTextBox_TextChanged
        AddHandler .Fields.PortTextBox.TextChanged, AddressOf .BusinessLogic.PortTextBox_TextChanged
        AddHandler .Fields.IsSecureCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSecureCheckBox_ToggleStateChanged
        AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
        AddHandler .Fields.LoginPasswordTextBox.TextChanged, AddressOf .BusinessLogic.LoginPasswordTextBox_TextChanged
        AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
        AddHandler .Fields.EmailSignatureTextBox.TextChanged, AddressOf .BusinessLogic.EmailSignatureTextBox_TextChanged
      End With
    End Sub

  End Class
End Namespace
