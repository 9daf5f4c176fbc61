Namespace BondedStockTransfer.List
  ''' <summary>
  ''' Connects control events to BusinessLogic handlers once, when Configuration.Initialise
  ''' constructs it after Fields and BusinessLogic. Pressing Enter in either filter input is routed
  ''' to the same handler as the Filter button, so it runs the filter. No handler is ever removed,
  ''' so building a second Controller on the same Fields would attach every handler twice.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.PurchaseOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.PurchaseOrderIDFilterSelector_Button_Click
        AddHandler .Fields.PurchaseOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.PurchaseOrderIDFilterSelector_TextChanged
        AddHandler .Fields.PurchaseOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      End With
    End Sub

  End Class
End Namespace
