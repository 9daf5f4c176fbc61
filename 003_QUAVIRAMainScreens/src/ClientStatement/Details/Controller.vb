' Connects the screen's controls to BusinessLogic handlers when it is constructed and keeps no
' state of its own. The config passed in must already hold Fields and BusinessLogic, which
' Configuration.Initialise creates before the Controller. Each new Controller adds its handlers
' again, so Configuration creates only one.
Imports QUAVIRA.Main.Screens.ClientStatement.Details
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Controls

Namespace ClientStatement.Details
Public Class Controller

#Region "Methods"

  Public Sub New(ByVal config As Configuration)
    With config
      'Add the main event hooks for the screen here
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.EditClientReceipt_BalanceButton.Click, AddressOf .BusinessLogic.EDITCLIENTRECEIPT_BALANCEBUTTON_Click
      AddHandler .Fields.UpdateClientStatementButton.Click, AddressOf .BusinessLogic.UpdateClientStatementButton_Click
      AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.EmailClientStatementButton.Click, AddressOf .BusinessLogic.EmailClientStatementButton_Click
      ' Both grids route their in-row button clicks to separate handlers. The sales order grid
      ' also reacts to row double-clicks.
      AddHandler .Fields.ClientStatementReceiptGrid.ButtonClick, AddressOf .BusinessLogic.ClientStatementReceiptGrid_ButtonClick
      AddHandler .Fields.ClientStatementSalesOrderGrid.ButtonClick, AddressOf .BusinessLogic.ClientStatementSalesOrderGrid_ButtonClick
      AddHandler .Fields.ClientStatementSalesOrderGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientStatementSalesOrderGrid_RowDoubleClick
      ' Changes to the location combo and to the notes text are also passed to BusinessLogic.
      AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
    End With
  End Sub

#End Region

End Class
End Namespace
