' Connects the controls of a bonded pick list details screen to their handlers. The constructor
' takes a Configuration and subscribes each event exposed by its Fields to a method on its
' BusinessLogic. The class keeps no state and holds no reference to the configuration afterwards,
' so all behaviour lives in the business logic once wiring is done.
Namespace BondedPickList.Details
    Public Class Controller
        ''' <summary>
        ''' Each AddressOf binds to the BusinessLogic instance present now, so replacing
        ''' config.BusinessLogic later leaves the old instance handling events. A second Controller
        ''' over the same configuration attaches every handler again, and each event would then run
        ''' its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            AddHandler config.Fields.Tabs.TabChanged, AddressOf config.BusinessLogic.TabChanged

            AddHandler config.Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click


            ' The main and notes cancel buttons share one handler, so a change to
            ' CancelButton_Click affects both.
            AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click


            AddHandler config.Fields.NotesSaveButton.Click, AddressOf config.BusinessLogic.NotesSaveButton_Click
            AddHandler config.Fields.NotesCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click

            AddHandler config.Fields.ConfirmBondedStockPickListButton.Click, AddressOf config.BusinessLogic.ConfirmBondedStockPickListButton_Click
            AddHandler config.Fields.DiscardBondedStockPickListButton.Click, AddressOf config.BusinessLogic.DiscardBondedStockPickListButton_Click
            AddHandler config.Fields.ViewStock_MovementButton.Click, AddressOf config.BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click
            AddHandler config.Fields.EditPurchaseOrderButton.Click, AddressOf config.BusinessLogic.EDITPURCHASEORDERBUTTON_Click

            AddHandler config.Fields.EditSalesOrderButton.Click, AddressOf config.BusinessLogic.EDITSALESORDERBUTTON_Click
            AddHandler config.Fields.AddBondedPickListButton.Click, AddressOf config.BusinessLogic.ADDBONDEDPICKLISTBUTTON_Click

            ' The grid reports button clicks, content changes, focus loss, and single and double
            ' row clicks as separate events, each with its own handler.
            AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
            AddHandler config.Fields.Grid.GridChanged, AddressOf config.BusinessLogic.Grid_GridChanged
            AddHandler config.Fields.Grid.Leave, AddressOf config.BusinessLogic.Grid_Leave

            AddHandler config.Fields.Grid.RowClick, AddressOf config.BusinessLogic.Grid_RowClick
            AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick

            ' Enter in the search box, product selector, both combo boxes and purchase order box
            ' also calls FilterButton_Click, so Enter applies the filter just as this button does.
            AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
            AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
            AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
            AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

            AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf config.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            ' The product filter has a text handler and a separate handler for the selector's own
            ' button.
            AddHandler config.Fields.ProductIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ProductIDFilterSelector_TextChanged
            AddHandler config.Fields.ProductIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler config.Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            AddHandler config.Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler config.Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            ' The purchase order box is the only filter input that also reports losing focus.
            AddHandler config.Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf config.BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
            AddHandler config.Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf config.BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
            AddHandler config.Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            AddHandler config.Fields.SupplierIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.SupplierIDFilterComboBox_SelectedValueChanged
            AddHandler config.Fields.SupplierIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            ' Neither checkbox has an Enter subscription, so toggling one calls only its own
            ' toggle handler.
            AddHandler config.Fields.IsNotZeroFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsNotZeroFilterCheckBox_ToggleStateChanged
            AddHandler config.Fields.HasStockFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.HasStockFilterCheckBox_ToggleStateChanged

            ' Note edits are reported on every text change, separately from the notes save button.
            AddHandler config.Fields.NotesTextBox.TextChanged, AddressOf config.BusinessLogic.NotesTextBox_TextChanged
        End Sub

    End Class
End Namespace
