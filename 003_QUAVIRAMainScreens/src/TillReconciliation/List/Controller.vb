Namespace TillReconciliation.List

''' <summary>
''' Holds no state. It only connects control events to BusinessLogic handlers, so each event's
''' behaviour is found in BusinessLogic.
''' </summary>
Public Class Controller

	''' <summary>
	''' Reads config.Fields and config.BusinessLogic, so both must already exist when this runs, as
	''' Configuration.Initialise ensures.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.EditTillReconciliationButton.Click, AddressOf .BusinessLogic.EDITTILLRECONCILIATIONBUTTON_Click
			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
			' Pressing Enter in any of the three filter controls runs the same handler as the
			' Filter button.
			AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.ReconciliationDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ReconciliationDateFromFilterDatePicker_ValueChanged
			' Each date picker has separate handlers for value changes and for losing focus.
			AddHandler .Fields.ReconciliationDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.ReconciliationDateFromFilterDatePicker_Leave
			AddHandler .Fields.ReconciliationDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.ReconciliationDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ReconciliationDateToFilterDatePicker_ValueChanged
			AddHandler .Fields.ReconciliationDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.ReconciliationDateToFilterDatePicker_Leave
			AddHandler .Fields.ReconciliationDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

		End With
	End Sub

End Class

End Namespace
