' Wires the credit line editor's controls to their handlers. The constructor subscribes each
' button click, combo selection change, text change and validation event in Fields to the matching
' method on the configuration's BusinessLogic, and keeps no state of its own.
' Configuration.Initialise builds it only after Fields and BusinessLogic exist, and only while its
' controller is still unset, so each handler is attached once per configuration.
Imports QUAVIRA.Common.Structures

Namespace SalesOrderCreditLine.Editor
  Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built; if either is Nothing the call
    ''' throws here, and Initialise catches that and aborts the screen.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.CreditTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CreditTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.PrivateNotesTextBox.TextChanged, AddressOf .BusinessLogic.PrivateNotesTextBox_TextChanged
        AddHandler .Fields.SalesOrderLineIDSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderLineIDSelector_TextChanged
        AddHandler .Fields.SalesOrderLineIDSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderLineIDSelectorButton_Click
        ' The price, quantity and VAT boxes each get both a TextChanged and a Validated handler,
        ' so BusinessLogic hears about every edit and also about each entry that has passed
        ' validation.
        AddHandler .Fields.CreditItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemPriceTextBox_TextChanged
        AddHandler .Fields.CreditItemPriceTextBox.Validated, AddressOf .BusinessLogic.CreditItemPriceTextBox_Validated
        AddHandler .Fields.CreditItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemQtyTextBox_TextChanged
        AddHandler .Fields.CreditItemQtyTextBox.Validated, AddressOf .BusinessLogic.CreditItemQtyTextBox_Validated
        AddHandler .Fields.CreditLinePriceExcVATTextBox.TextChanged, AddressOf .BusinessLogic.CreditLinePriceExcVATTextBox_TextChanged
        AddHandler .Fields.CreditLinePriceExcVATTextBox.Validated, AddressOf .BusinessLogic.CreditLinePriceExcVATTextBox_Validated
        AddHandler .Fields.CreditLinePriceIncVATTextBox.TextChanged, AddressOf .BusinessLogic.CreditLinePriceIncVATTextBox_TextChanged
        AddHandler .Fields.CreditLinePriceIncVATTextBox.Validated, AddressOf .BusinessLogic.CreditLinePriceIncVATTextBox_Validated
        AddHandler .Fields.CreditLinePriceVATTextBox.TextChanged, AddressOf .BusinessLogic.CreditLinePriceVATTextBox_TextChanged
        AddHandler .Fields.CreditLinePriceVATTextBox.Validated, AddressOf .BusinessLogic.CreditLinePriceVATTextBox_Validated
        AddHandler .Fields.RotationNoUnboundComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RotationNoUnboundComboBox_SelectedValueChanged
      End With
    End Sub

  End Class
End Namespace
