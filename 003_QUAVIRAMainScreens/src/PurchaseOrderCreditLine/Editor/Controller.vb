' Connects each input control and button on the editor screen to its handler in the screen's
' BusinessLogic layer, so user actions reach that layer. The constructor needs a Configuration
' whose Fields and BusinessLogic already exist; Configuration.Initialise builds those before it
' creates the Controller. Handlers are only ever added, never removed, so one Controller per
' Configuration keeps each event from firing twice.
Namespace PurchaseOrderCreditLine.Editor

    Public Class Controller

        ' Constructor
        Public Sub New(config As Configuration)

            ' Reading .Fields or .BusinessLogic while either is still Nothing would throw here, so
            ' the order in which Configuration builds its layers matters.
            With config

                ' Link the business-logic (BusinessLogic.vb) with the user-interaction (Fields.vb/Fields.designer.vb). 
                ' Add/set the event-handlers in order of the control-creation process (Fields.designer.vb)).

                ' Hook up the button-navigation events
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Hook up the dropdown events
                AddHandler .Fields.CreditTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CreditTypeIDComboBox_SelectedValueChanged

                ' Hook up the text-change events
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.PurchaseOrderLineIDSelector.TextChanged, AddressOf .BusinessLogic.PurchaseOrderLineIDSelector_TextChanged
                ' The selector's button gets its own Click handler, separate from the TextChanged
                ' handler on the selector's text.
                AddHandler .Fields.PurchaseOrderLineIDSelector_Button.Click, AddressOf .BusinessLogic.PurchaseOrderLineIDSelectorButton_Click
                AddHandler .Fields.CreditItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemPriceTextBox_TextChanged
                ' Validated runs only after focus leaves the box and validation succeeds, unlike
                ' TextChanged, which runs on every edit. The price, quantity and line-price boxes
                ' each get both handlers.
                AddHandler .Fields.CreditItemPriceTextBox.Validated, AddressOf .BusinessLogic.CreditItemPriceTextBox_Validated
                AddHandler .Fields.CreditItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.CreditItemQtyTextBox_TextChanged
                AddHandler .Fields.CreditItemQtyTextBox.Validated, AddressOf .BusinessLogic.CreditItemQtyTextBox_Validated
                AddHandler .Fields.CreditLinePriceTextBox.TextChanged, AddressOf .BusinessLogic.CreditLinePriceTextBox_TextChanged
                AddHandler .Fields.CreditLinePriceTextBox.Validated, AddressOf .BusinessLogic.CreditLinePriceTextBox_Validated

            End With

        End Sub

    End Class

End Namespace
