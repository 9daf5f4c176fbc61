' Connects the details screen's control events to BusinessLogic handlers. The Controller keeps no
' state of its own; all its work happens in the constructor. Configuration's Fields and
' BusinessLogic must exist before the Controller is constructed. AddHandler subscriptions are
' never removed here, so each new Controller built over the same Fields would add every handler
' again. Configuration builds only one.
Imports CloudStreet.WinForms.Base

Namespace Region.Details
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            ' AddressOf .BusinessLogic binds each delegate to the BusinessLogic instance current
            ' at construction. If a different instance were assigned later, these handlers would
            ' still call the old one.
            With config

                AddHandler config.Fields.AddRegionButton.Click, AddressOf .BusinessLogic.ADDREGIONBUTTON_Click
                AddHandler config.Fields.EditNavigateBackButton.Click, AddressOf .BusinessLogic.EDITNAVIGATEBACKBUTTON_Click

                ' Grid button clicks and row double-clicks each get their own handler.
                AddHandler config.Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler config.Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' The filter panel buttons cover filtering, clearing the filters, and collapsing
                ' or expanding the panel.
                AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Pressing Enter in any filter control calls FilterButton_Click, the same handler
                ' as the filter button. A value change in each filter goes to that filter's own
                ' handler.
                AddHandler config.Fields.ContinentRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContinentRegionIDFilterComboBox_SelectedValueChanged
                AddHandler config.Fields.ContinentRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler config.Fields.CountryRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryRegionIDFilterComboBox_SelectedValueChanged
                AddHandler config.Fields.CountryRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler config.Fields.RegionRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionRegionIDFilterComboBox_SelectedValueChanged
                AddHandler config.Fields.RegionRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler config.Fields.SubRegionRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SubRegionRegionIDFilterComboBox_SelectedValueChanged
                AddHandler config.Fields.SubRegionRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The search text box reacts to TextChanged, firing on each edit, instead of a
                ' selection change.
                AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


            End With

        End Sub

    End Class
End Namespace
