' Connects each control event of the supplier price list screen to its handler on the screen's
' BusinessLogic object. The constructor does all of this work and the class keeps no state of its
' own. It reads config.Fields and config.BusinessLogic, so Configuration.Initialise must create
' both before creating a Controller. Because handlers are added on every construction, a second
' Controller on the same configuration would run each handler twice.
Namespace SupplierPrice.List
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

#Region " Initialise controls "

            ' The save and cancel buttons under the grid both go to BusinessLogic, and the cancel
            ' handler is the generally named CancelButton_Click.
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AddSupplierQuoteButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERQUOTEBUTTON_Click
            AddHandler .Fields.EditExportPricesButton.Click, AddressOf .BusinessLogic.EDITEXPORTPRICESBUTTON_Click
            AddHandler .Fields.ViewSupplierPriceImportButton.Click, AddressOf .BusinessLogic.VIEWSUPPLIERPRICEIMPORTBUTTON_Click

            ' Grid events cover button cells, whole-grid changes, leaving the grid, cell edits,
            ' editor set-up and row clicks.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            ' The four filter panel buttons handle filtering, clearing, collapsing and expanding.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' Every filter control sends EnterKeyPressed to FilterButton_Click, so pressing Enter
            ' in any filter acts the same as clicking the Filter button.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
            ' Each selector has two handlers: one for text typed into the field and one for its
            ' companion button.
            AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
            AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.SupplierQuoteIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierQuoteIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SupplierQuoteIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
            AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

#End Region

        End With

    End Sub

End Class
End Namespace
