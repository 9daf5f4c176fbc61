' Wires the screen's grid and filter panel events to BusinessLogic handlers.
' Configuration.Initialise constructs it once, after Fields and BusinessLogic exist, so each
' handler is attached a single time.
Namespace ClientStock.Details
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            'grid
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' A double-click runs its own permission and pick-list checks before reusing the pick
            ' list button's action.
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            'filter panel - buttons
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'filter panel - filters
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in the location filter runs the same handler as clicking the Filter
            ' button.
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With
    End Sub

End Class
End Namespace
