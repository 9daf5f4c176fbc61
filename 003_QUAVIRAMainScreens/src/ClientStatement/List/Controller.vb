' Connects each control event of the list screen to a handler on the configuration's
' BusinessLogic, all at once in the constructor. The constructor reads config.Fields and
' config.BusinessLogic, so Configuration.Initialise creates both before it builds the Controller.
' No handler is ever removed, and Configuration builds a Controller only while its own reference
' is Nothing, so each event gets one subscription. Enter in any filter input, whether the search
' box, a combo box, the client selector or a date picker, runs the same FilterButton_Click handler
' as the Filter button, while the check boxes react only to toggle changes.
#Region "   Imports"

Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Main.Screens.ClientStatement.List.UIFields

#End Region

Namespace ClientStatement.List
	''' <summary>
	''' Holds no state of its own; its only effect is the subscriptions made in the constructor.
	''' </summary>
	Public Class Controller

    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.AddClientStatementButton.Click, AddressOf config.BusinessLogic.ADDCLIENTSTATEMENTBUTTON_Click
      AddHandler config.Fields.GenerateAllStatementsButton.Click, AddressOf config.BusinessLogic.GenerateAllStatementsButton_Click
      AddHandler config.Fields.AddClientStatement_ProcessButton.Click, AddressOf config.BusinessLogic.ADDCLIENTSTATEMENT_PROCESSBUTTON_Click

      AddHandler config.Fields.ExportClientStatementListButton.Click, AddressOf config.BusinessLogic.ExportClientStatementListButton_Click

      ' The grid raises both ButtonClick and RowDoubleClick, and each has its own handler.
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick

      ' Filter Panel
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      ' Clear, Collapse and Expand each have their own handler, separate from the Filter button's.
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

      ' Filter Panel
      AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf config.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      ' Because many controls share FilterButton_Click, the sender it receives may be an input
      ' control rather than the Filter button.
      AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.ClientIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ClientIDFilterSelector_TextChanged
      ' The client selector's button has its own Click handler, apart from the selector's
      ' TextChanged.
      AddHandler config.Fields.ClientIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ClientIDFilterSelector_Button_Click
      AddHandler config.Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.LastSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LastSaleLocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.LastSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.FromDateFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.FromDateFilterDatePicker_ValueChanged
      ' Each date picker gets a Leave handler as well as ValueChanged, so leaving the field runs
      ' code of its own.
      AddHandler config.Fields.FromDateFilterDatePicker.Leave, AddressOf config.BusinessLogic.FromDateFilterDatePicker_Leave
      AddHandler config.Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      AddHandler config.Fields.ToDateFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.ToDateFilterDatePicker_ValueChanged
      AddHandler config.Fields.ToDateFilterDatePicker.Leave, AddressOf config.BusinessLogic.ToDateFilterDatePicker_Leave
      AddHandler config.Fields.ToDateFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

      ' The check boxes have no EnterKeyPressed wiring, so Enter does not run the filter from
      ' them.
      AddHandler config.Fields.HasPositiveStatementBalanceFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.HasPositiveStatementBalanceFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsWWAgencyFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsNotWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsNotWWAgencyFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsNotSentFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsNotSentFilterCheckBox_ToggleStateChanged

    End Sub


	End Class

End Namespace
