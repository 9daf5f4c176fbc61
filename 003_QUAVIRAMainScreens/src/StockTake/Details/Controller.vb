' Connects every button, grid, tab and filter control of the Stocktake Items screen to its handler
' on the shared BusinessLogic object. The wiring happens once, in the constructor. The
' Configuration must already hold both Fields and BusinessLogic when this runs; otherwise the With
' block reads Nothing. Handlers are never removed, so they stay attached for as long as the
' controls exist.
Option Explicit On
Option Infer Off
Option Strict On

Namespace StockTake.Details
    Public Class Controller


#Region " Constructor "

        ''' <summary>
        ''' Configuration creates a Controller only when it has none, which keeps each handler from
        ''' being attached twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' A tab change goes to BusinessLogic, which matters because Refresh reloads only
                ' the selected tab's grids.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The main cancel button is routed to the general CancelButton_Click handler
                ' rather than to a handler specific to the main tab.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ConfirmStockTakeButton.Click, AddressOf .BusinessLogic.ConfirmStockTakeButton_Click
                AddHandler .Fields.DiscardStockTakeButton.Click, AddressOf .BusinessLogic.DiscardStockTakeButton_Click
                AddHandler .Fields.AddStockTakeItemButton.Click, AddressOf .BusinessLogic.ADDSTOCKTAKEITEMBUTTON_Click
                AddHandler .Fields.ViewStock_MovementButton.Click, AddressOf .BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click
                AddHandler .Fields.ExportStocktakeItemReportButton.Click, AddressOf .BusinessLogic.ExportStocktakeItemReportButton_Click
                AddHandler .Fields.ExportStocktakeItem_TotalsReportButton.Click, AddressOf .BusinessLogic.ExportStocktakeItem_TotalsReportButton_Click
                ' The main grid takes seven events, covering buttons, edits, focus loss and row
                ' clicks; the two other grids take only button clicks and row double-clicks.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.StocktakeItem_TotalsGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeItem_TotalsGrid_ButtonClick
                AddHandler .Fields.StocktakeItem_TotalsGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeItem_TotalsGrid_RowDoubleClick
                AddHandler .Fields.StocktakeItem_InvalidCorrectionGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeItem_InvalidCorrectionGrid_ButtonClick
                AddHandler .Fields.StocktakeItem_InvalidCorrectionGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeItem_InvalidCorrectionGrid_RowDoubleClick
                ' The filter button applies the filters, and the clear, collapse and expand
                ' buttons handle the rest of the filter panel's own actions.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' Each filter control has a change handler for its own value, while its
                ' EnterKeyPressed event is routed to FilterButton_Click.
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                ' Pressing Enter in the search box, the location or count-by combo box, or the
                ' product selector applies the filters exactly as the filter button does.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
                AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
                AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.CountByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.CountByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The two checkboxes have no Enter handler; a change of their toggle state goes to
                ' their own handlers.
                AddHandler .Fields.IsNotEmptyLocationFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotEmptyLocationFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotAsPlannedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAsPlannedFilterCheckBox_ToggleStateChanged
            End With
        End Sub

#End Region

    End Class
End Namespace
