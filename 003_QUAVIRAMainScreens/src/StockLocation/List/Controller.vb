Namespace StockLocation.List
  ''' <summary>
  ''' Wires the screen's controls to BusinessLogic handlers. It keeps no state of its own after
  ''' construction.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built, which Initialise ensures by
    ''' creating them first. Handlers are never removed here, so a second Controller for the same
    ''' screen would attach each one again.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.Grid.GridChanged, AddressOf config.BusinessLogic.Grid_GridChanged
      AddHandler config.Fields.Grid.CellEditorInitialised, AddressOf config.BusinessLogic.Grid_CellEditorInitialised
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowClick, AddressOf config.BusinessLogic.Grid_RowClick
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      AddHandler config.Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.GridSaveButton.Click, AddressOf config.BusinessLogic.GridSaveButton_Click
      AddHandler config.Fields.GridCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
      AddHandler config.Fields.Grid.Leave, AddressOf config.BusinessLogic.Grid_Leave
      ' Pressing Enter in the location combo runs the same FilterButton_Click as the filter
      ' button.
      AddHandler config.Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
