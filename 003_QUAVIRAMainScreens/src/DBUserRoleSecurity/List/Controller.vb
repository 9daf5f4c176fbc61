Namespace DBUserRoleSecurity.List
	''' <summary>
	''' Wires each control event to its BusinessLogic handler. Needs Fields and BusinessLogic built
	''' first; Initialise creates one Controller, so each handler is attached once.
	''' </summary>
	Public Class Controller

		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				' Changing a combo's selection runs that combo's own handler.
				' DataBinder.RefreshMainFilters sets WFSV.IsSuppressEvents around its own changes
				' to these combos.
				AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.SecurityGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SecurityGroupIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in either filter combo runs the same handler as the Filter
				' button, so both paths filter the same way.
				AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.SecurityGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub

	End Class
End Namespace
