' Connects the screen's controls to BusinessLogic: the constructor subscribes each tab-change,
' button, grid, combo box, text box and check box event in Fields to a matching BusinessLogic
' handler. It needs a Configuration whose Fields and BusinessLogic already exist, which Initialise
' ensures by creating them before this class, and it keeps no state of its own. Handlers are added
' here and never removed, so each Controller instance would attach a second set; Initialise
' creates only one per Configuration.
Namespace DeliveryMethod.Details
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' All three cancel buttons share CancelButton_Click, while each tab's save button
                ' has its own handler.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.DeliveryItemCostSaveButton.Click, AddressOf .BusinessLogic.DeliveryItemCostSaveButton_Click
                AddHandler .Fields.DeliveryItemCostCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DeliveryBandCostSaveButton.Click, AddressOf .BusinessLogic.DeliveryBandCostSaveButton_Click
                AddHandler .Fields.DeliveryBandCostCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

                ' Each grid subscribes the same five events to its own set of handlers, so the
                ' item and band grids are handled independently.
                AddHandler .Fields.DeliveryItemCostGrid.ButtonClick, AddressOf .BusinessLogic.DeliveryItemCostGrid_ButtonClick
                AddHandler .Fields.DeliveryItemCostGrid.GridChanged, AddressOf .BusinessLogic.DeliveryItemCostGrid_GridChanged
                AddHandler .Fields.DeliveryItemCostGrid.Leave, AddressOf .BusinessLogic.DeliveryItemCostGrid_Leave
                AddHandler .Fields.DeliveryItemCostGrid.CellEditorInitialised, AddressOf .BusinessLogic.DeliveryItemCostGrid_CellEditorInitialised
                AddHandler .Fields.DeliveryItemCostGrid.RowClick, AddressOf .BusinessLogic.DeliveryItemCostGrid_RowClick

                AddHandler .Fields.DeliveryBandCostGrid.ButtonClick, AddressOf .BusinessLogic.DeliveryBandCostGrid_ButtonClick
                AddHandler .Fields.DeliveryBandCostGrid.GridChanged, AddressOf .BusinessLogic.DeliveryBandCostGrid_GridChanged
                AddHandler .Fields.DeliveryBandCostGrid.Leave, AddressOf .BusinessLogic.DeliveryBandCostGrid_Leave
                AddHandler .Fields.DeliveryBandCostGrid.CellEditorInitialised, AddressOf .BusinessLogic.DeliveryBandCostGrid_CellEditorInitialised
                AddHandler .Fields.DeliveryBandCostGrid.RowClick, AddressOf .BusinessLogic.DeliveryBandCostGrid_RowClick

                AddHandler .Fields.DeliveryCostTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryCostTypeIDComboBox_SelectedValueChanged

                ' Text boxes are wired on TextChanged, so their handlers run on every edit rather
                ' than only when focus leaves; the combo box and check box use their value-changed
                ' and toggle events instead.
                AddHandler .Fields.DeliveryMethodNameTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryMethodNameTextBox_TextChanged

                AddHandler .Fields.FlatCostTextBox.TextChanged, AddressOf .BusinessLogic.FlatCostTextBox_TextChanged

                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

                AddHandler .Fields.PackingCostUpTo12ItemTextBox.TextChanged, AddressOf .BusinessLogic.PackingCostUpTo12ItemTextBox_TextChanged

                AddHandler .Fields.PackingCostUpTo1ItemTextBox.TextChanged, AddressOf .BusinessLogic.PackingCostUpTo1ItemTextBox_TextChanged

                AddHandler .Fields.PackingCostUpTo3ItemTextBox.TextChanged, AddressOf .BusinessLogic.PackingCostUpTo3ItemTextBox_TextChanged

                AddHandler .Fields.PackingCostUpTo6ItemTextBox.TextChanged, AddressOf .BusinessLogic.PackingCostUpTo6ItemTextBox_TextChanged

                AddHandler .Fields.ShippingCostFirstBatchTextBox.TextChanged, AddressOf .BusinessLogic.ShippingCostFirstBatchTextBox_TextChanged

                AddHandler .Fields.ShippingCostSubsequentBatchTextBox.TextChanged, AddressOf .BusinessLogic.ShippingCostSubsequentBatchTextBox_TextChanged
            End With
        End Sub
    End Class
End Namespace
