' Connects the grid, the filter panel buttons and the location filter combo box to BusinessLogic
' handlers when constructed, so Configuration must build Fields and BusinessLogic first. The class
' keeps no state of its own.
Namespace BondedStock.Details
Public Class Controller
#Region "Constructors"

	Public Sub New(config As Configuration)
		With config
			' Grid
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel Buttons
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			' Filter Panel Controls
			AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
			' Pressing Enter in the location filter runs the same handler as the Filter button.
			AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
		End With
	End Sub

#End Region

End Class
End Namespace
