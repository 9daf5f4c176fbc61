' Hooks each toolbar button and input control event in Fields to its BusinessLogic handler and
' holds no state of its own. It must be constructed after Fields and BusinessLogic exist, as
' Configuration.Initialise does. The handlers are never removed here, so a second Controller on
' the same Fields would attach each one twice.
Namespace Address_Client.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            ' Toolbar Buttons
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' MainCancelButton's control is also set as the form's CancelButton in
            ' Configuration.ShowScreen, so pressing Escape raises this Click as well.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click

            ' Control events
            AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
            AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
            AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
            AddHandler .Fields.CountryTextBox.TextChanged, AddressOf .BusinessLogic.CountryTextBox_TextChanged
            AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
            ' The check boxes raise ToggleStateChanged instead of TextChanged, so their handlers
            ' take that event's signature.
            AddHandler .Fields.IsMainDeliveryAddressCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMainDeliveryAddressCheckBox_ToggleStateChanged
            AddHandler .Fields.IsMainInvoiceAddressCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMainInvoiceAddressCheckBox_ToggleStateChanged
            AddHandler .Fields.PostcodeTextBox.TextChanged, AddressOf .BusinessLogic.PostcodeTextBox_TextChanged
            AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
        End With

    End Sub

End Class
End Namespace
