' Connects the editor's controls to BusinessLogic. The constructor adds handlers for the save and
' cancel clicks and for changes to client, payment method, amount and date, so each of these user
' actions runs a BusinessLogic method.
Namespace ClientPayment.Editor
Public Class Controller
  ' ========================================================================
  ' ==== Main screen object events
  ' ========================================================================
  Public Sub New(ByVal config As QUAVIRA.Main.Screens.ClientPayment.Editor.Configuration)
    ' Fields and BusinessLogic must already exist, and Configuration.Initialise creates both
    ' before it creates the Controller.
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
      AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click

      AddHandler .Fields.PaymentMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodIDComboBox_SelectedValueChanged
      AddHandler .Fields.ReceiptAmtTextBox.TextChanged, AddressOf .BusinessLogic.ReceiptAmtTextBox_TextChanged
      AddHandler .Fields.ReceiptDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.ReceiptDateTimeDateTimePicker_ValueChanged

    End With
  End Sub


End Class
End Namespace
