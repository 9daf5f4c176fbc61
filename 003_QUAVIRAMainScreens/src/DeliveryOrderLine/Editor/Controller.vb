' Controller connects the editor's controls to their BusinessLogic handlers and keeps no state of
' its own. Its constructor subscribes the Save, Delete and Cancel clicks, the text, date and combo
' change events, and the related purchase order selector events. Each event goes to the matching
' handler on the BusinessLogic instance that exists when the subscription is made. It therefore
' has to be created after Fields and BusinessLogic, which is the order Initialise follows.
Namespace DeliveryOrderLine.Editor
  Public Class Controller

#Region "CONSTRUCTOR"
    Public Sub New(config As Configuration)
      With config

        ' None of these handlers is ever removed, so every new Controller would add another
        ' subscription. Initialise creates a Controller only while none exists yet.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ApproxWeightTextBox.TextChanged, AddressOf .BusinessLogic.ApproxWeightTextBox_TextChanged
        AddHandler .Fields.CollectionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.CollectionDateDatePicker_ValueChanged
        AddHandler .Fields.CollectionLocationTextBox.TextChanged, AddressOf .BusinessLogic.CollectionLocationTextBox_TextChanged
        AddHandler .Fields.DeliveryLocationTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryLocationTextBox_TextChanged
        AddHandler .Fields.DeliveryServiceLevelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryServiceLevelIDComboBox_SelectedValueChanged
        AddHandler .Fields.LinePriceTextBox.TextChanged, AddressOf .BusinessLogic.LinePriceTextBox_TextChanged
        AddHandler .Fields.NoOfCasesTextBox.TextChanged, AddressOf .BusinessLogic.NoOfCasesTextBox_TextChanged
        AddHandler .Fields.NoOfPalletsTextBox.TextChanged, AddressOf .BusinessLogic.NoOfPalletsTextBox_TextChanged
        AddHandler .Fields.NoteTextBox.TextChanged, AddressOf .BusinessLogic.NoteTextBox_TextChanged
        AddHandler .Fields.RedsExcVATTextBox.TextChanged, AddressOf .BusinessLogic.RedsExcVATTextBox_TextChanged
        AddHandler .Fields.ReleaseCodeTextBox.TextChanged, AddressOf .BusinessLogic.ReleaseCodeTextBox_TextChanged
        AddHandler .Fields.RelatedPurchaseOrderIDSelector.TextChanged, AddressOf .BusinessLogic.RelatedPurchaseOrderIDSelector_TextChanged
        AddHandler .Fields.RelatedPurchaseOrderIDSelector_Button.Click, AddressOf .BusinessLogic.RelatedPurchaseOrderIDSelectorButton_Click
        AddHandler .Fields.ScheduledDeliveryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateDatePicker_ValueChanged

      End With
    End Sub
#End Region

  End Class
End Namespace
