' Connects the screen's control events to BusinessLogic handlers once, when the object is
' constructed. The Configuration passed in must already have both Fields and BusinessLogic
' created, because each AddHandler reads them straight away. The Filter button and the Enter key
' in both filter controls all lead to the same FilterButton_Click.
Imports QUAVIRA.Common.Helpers

Namespace Location.List
Public Class Controller


    Public Sub New(config As Configuration)


        With config

            AddHandler .Fields.AddLocationButton.Click, AddressOf .BusinessLogic.ADDLOCATIONBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick


            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' Enter in the search box applies the filters the same way a click on the Filter
            ' button does.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LocationTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With


    End Sub


End Class
End Namespace
