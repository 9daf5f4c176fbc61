' Connects the screen's buttons and grids to their BusinessLogic handlers when the Controller is
' constructed, and keeps no state of its own. The constructor reads config.Fields and
' config.BusinessLogic, so both must already exist. Every construction adds the handlers again.
' Configuration builds only one Controller per instance, which keeps each event bound once.
Imports CloudStreet.WinForms.Controls.Buttons


Namespace ClientReceipt_Balance.Details


  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        ' Save, cancel and adjustment clicks all go to handlers on the same BusinessLogic
        ' instance.
        AddHandler .Fields.MainSaveButton.Click, New CloudStreet.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.MainSaveButton_Click)
        AddHandler .Fields.MainCancelButton.Click, New CloudStreet.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CancelButton_Click)
        AddHandler .Fields.Main_AddClientReceipt_AdjustmentButton.Click, New CloudStreet.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.MAIN_ADDCLIENTRECEIPT_ADJUSTMENTBUTTON_Click)

        ' The client receipt grid forwards change, leave, cell edit and row click events.
        AddHandler .Fields.ClientReceipt_UnallocatedGrid.GridChanged, New CloudStreet.WinForms.Controls.Grids.Grid.GridChangedEventHandler(AddressOf .BusinessLogic.ClientReceipt_UnallocatedGrid_GridChanged)
        AddHandler .Fields.ClientReceipt_UnallocatedGrid.Leave, AddressOf .BusinessLogic.ClientReceipt_UnallocatedGrid_Leave
        AddHandler .Fields.ClientReceipt_UnallocatedGrid.CellValueChanged, New CloudStreet.WinForms.Controls.Grids.Grid.CellValueChangedEventHandler(AddressOf .BusinessLogic.ClientReceipt_UnallocatedGrid_CellValueChanged)
        AddHandler .Fields.ClientReceipt_UnallocatedGrid.RowClick, New CloudStreet.WinForms.Controls.Grids.Grid.RowClickEventHandler(AddressOf .BusinessLogic.ClientReceipt_UnallocatedGrid_RowClick)

        ' The sales order grid also forwards button and row double-click events, which the receipt
        ' grid does not.
        AddHandler .Fields.SalesOrder_UnallocatedGrid.ButtonClick, New CloudStreet.WinForms.Controls.Grids.Grid.ButtonClickEventHandler(AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_ButtonClick)

        AddHandler .Fields.SalesOrder_UnallocatedGrid.GridChanged, New CloudStreet.WinForms.Controls.Grids.Grid.GridChangedEventHandler(AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_GridChanged)
        AddHandler .Fields.SalesOrder_UnallocatedGrid.Leave, AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_Leave
        AddHandler .Fields.SalesOrder_UnallocatedGrid.CellValueChanged, New CloudStreet.WinForms.Controls.Grids.Grid.CellValueChangedEventHandler(AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_CellValueChanged)
        AddHandler .Fields.SalesOrder_UnallocatedGrid.RowClick, New CloudStreet.WinForms.Controls.Grids.Grid.RowClickEventHandler(AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_RowClick)
        AddHandler .Fields.SalesOrder_UnallocatedGrid.RowDoubleClick, New CloudStreet.WinForms.Controls.Grids.Grid.RowDoubleClickEventHandler(AddressOf .BusinessLogic.SalesOrder_UnallocatedGrid_RowDoubleClick)

      End With

    End Sub

  End Class

End Namespace
