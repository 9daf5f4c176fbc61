Namespace Variety.List

''' <summary>
''' Connects the screen's controls to BusinessLogic handlers. Configuration creates it once, so each
''' handler is attached only once.
''' </summary>
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			' KeyDown calls these same two handlers directly for Alt+C and Alt+S.
			AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

			' The grid's own events drive deletion, row validation, leaving and error display.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
			AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
			AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
			' Pressing Enter in the search box runs the same handler as the Filter button.
			AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

		End With
	End Sub

End Class

End Namespace
