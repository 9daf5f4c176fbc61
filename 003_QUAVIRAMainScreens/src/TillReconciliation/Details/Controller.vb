' Wires the screen's UI events to BusinessLogic handlers in its constructor and keeps no state of
' its own. The tab control reports tab changes, the footer buttons report clicks, and each
' editable amount text box reports both TextChanged and Validated, while the notes box reports
' only TextChanged. The configuration passed in must already expose Fields and BusinessLogic,
' which Configuration.Initialise guarantees by building both first. Handlers are never removed, so
' building a second Controller against the same configuration would attach every handler twice.
' Initialise avoids this by creating the Controller only once.
Option Explicit On
Option Strict On

Namespace TillReconciliation.Details

  Public Class Controller

    Public Sub New(ByVal config As QUAVIRA.Main.Screens.TillReconciliation.Details.Configuration)

      ' Each AddressOf binds to the BusinessLogic instance that exists at this moment, so
      ' replacing that instance later would not re-route these events.
      With config

        ' Setup UI Event Handlers
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.ConfirmTillReconciliationButton.Click, AddressOf .BusinessLogic.ConfirmTillReconciliationButton_Click

        AddHandler .Fields.CardsActualBalanceTextBox.TextChanged, AddressOf .BusinessLogic.CardsActualBalanceTextBox_TextChanged
        AddHandler .Fields.CardsActualBalanceTextBox.Validated, AddressOf .BusinessLogic.CardsActualBalanceTextBox_Validated
        AddHandler .Fields.CashActualBalanceTextBox.TextChanged, AddressOf .BusinessLogic.CashActualBalanceTextBox_TextChanged
        AddHandler .Fields.CashActualBalanceTextBox.Validated, AddressOf .BusinessLogic.CashActualBalanceTextBox_Validated
        AddHandler .Fields.CashBankedTextBox.TextChanged, AddressOf .BusinessLogic.CashBankedTextBox_TextChanged
        AddHandler .Fields.CashBankedTextBox.Validated, AddressOf .BusinessLogic.CashBankedTextBox_Validated
        AddHandler .Fields.CashFromSafeTextBox.TextChanged, AddressOf .BusinessLogic.CashFromSafeTextBox_TextChanged
        AddHandler .Fields.CashFromSafeTextBox.Validated, AddressOf .BusinessLogic.CashFromSafeTextBox_Validated
        AddHandler .Fields.CashSpentTextBox.TextChanged, AddressOf .BusinessLogic.CashSpentTextBox_TextChanged
        AddHandler .Fields.CashSpentTextBox.Validated, AddressOf .BusinessLogic.CashSpentTextBox_Validated
        AddHandler .Fields.CashToSafeTextBox.TextChanged, AddressOf .BusinessLogic.CashToSafeTextBox_TextChanged
        AddHandler .Fields.CashToSafeTextBox.Validated, AddressOf .BusinessLogic.CashToSafeTextBox_Validated
        AddHandler .Fields.ChequesActualBalanceTextBox.TextChanged, AddressOf .BusinessLogic.ChequesActualBalanceTextBox_TextChanged
        AddHandler .Fields.ChequesActualBalanceTextBox.Validated, AddressOf .BusinessLogic.ChequesActualBalanceTextBox_Validated
        AddHandler .Fields.ChequesBankedTextBox.TextChanged, AddressOf .BusinessLogic.ChequesBankedTextBox_TextChanged
        AddHandler .Fields.ChequesBankedTextBox.Validated, AddressOf .BusinessLogic.ChequesBankedTextBox_Validated
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
