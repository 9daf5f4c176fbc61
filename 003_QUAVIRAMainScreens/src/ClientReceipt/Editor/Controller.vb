' Wires the editor's control events to BusinessLogic handlers in the constructor. The
' Configuration must therefore already hold both its Fields and its BusinessLogic when a
' Controller is built, and Initialise creates them in that order.
Namespace ClientReceipt.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_EditVoucherNoButton.Click, AddressOf .BusinessLogic.MAIN_EDITVOUCHERNOBUTTON_Click

            AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
            AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
            AddHandler .Fields.PaymentMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodIDComboBox_SelectedValueChanged
            AddHandler .Fields.ReceiptDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.ReceiptDateTimeDateTimePicker_ValueChanged
            ' The voucher, tendered and receipt amount boxes each get a TextChanged and a
            ' Validated handler. BusinessLogic is called on every edit and again once validation
            ' passes on leaving the box.
            AddHandler .Fields.VoucherNoTextTextBox.TextChanged, AddressOf .BusinessLogic.VoucherNoTextTextBox_TextChanged
            AddHandler .Fields.VoucherNoTextTextBox.Validated, AddressOf .BusinessLogic.VoucherNoTextTextBox_Validated
            AddHandler .Fields.Amount_TenderedTextBox.TextChanged, AddressOf .BusinessLogic.Amount_TenderedTextBox_TextChanged
            AddHandler .Fields.Amount_TenderedTextBox.Validated, AddressOf .BusinessLogic.Amount_TenderedTextBox_Validated
            AddHandler .Fields.ReceiptAmtTextBox.TextChanged, AddressOf .BusinessLogic.ReceiptAmtTextBox_TextChanged
            AddHandler .Fields.ReceiptAmtTextBox.Validated, AddressOf .BusinessLogic.ReceiptAmtTextBox_Validated
        End With
    End Sub

End Class
End Namespace
