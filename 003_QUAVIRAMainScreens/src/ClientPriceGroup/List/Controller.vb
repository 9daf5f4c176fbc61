' Connects the screen's controls to the BusinessLogic handlers in its constructor and keeps no
' state of its own. It reads .Fields and .BusinessLogic from the configuration, so both must exist
' before it is created.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons

Namespace ClientPriceGroup.List
  Public Class Controller
    Public Sub New (config As Configuration)
      With config

        'Main Buttons
        AddHandler .Fields.AddClientPriceGroupButton.Click, AddressOf .BusinessLogic.ADDCLIENTPRICEGROUPBUTTON_Click

        'Grid Buttons
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        ' A double-click goes through the same permission check as the edit button before editing.
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        'Filter Buttons
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        'Collapse / Expand 
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        'Filter Fields
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceGroupIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in either filter input acts like pressing the Filter button.
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' The selector's TextChanged event drives the filter validity and content hiding for the
        ' client filter.
        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With
    End Sub
  End Class
End Namespace
