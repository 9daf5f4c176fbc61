' Wires up the purchase order details screen. The Controller constructor takes a Configuration and
' subscribes methods of its BusinessLogic object to events raised by the controls in its Fields
' object. Tabs, buttons, grids, the delivery status filter combo box, the note text boxes and the
' scheduled delivery date picker all route their reactions into BusinessLogic. Both Fields and
' BusinessLogic must be set before construction, and the Controller keeps no reference to either
' once the constructor returns.
Namespace PurchaseOrder.Details

    Public Class Controller
        ''' <summary>
        ''' Handlers are only added here and never removed, so they live as long as the controls do.
        ''' Building a second Controller on the same configuration subscribes again, and each
        ''' handler then runs once per subscription for every event.
        ''' </summary>
        Sub New(config As Configuration)
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' CancelButton_Click is also attached to the purchase order line cancel button
                ' below. The same method runs for both buttons, so any difference in handling has
                ' to come from the sender it receives.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.PurchaseOrderLineSaveButton.Click, AddressOf .BusinessLogic.PurchaseOrderLineSaveButton_Click
                AddHandler .Fields.PurchaseOrderLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click
                AddHandler .Fields.CancelPurchaseOrderButton.Click, AddressOf .BusinessLogic.CancelPurchaseOrderButton_Click
                AddHandler .Fields.PendingPurchaseOrderButton.Click, AddressOf .BusinessLogic.PendingPurchaseOrderButton_Click
                AddHandler .Fields.EditPurchaseOrder_ProcessButton.Click, AddressOf .BusinessLogic.EDITPURCHASEORDER_PROCESSBUTTON_Click
                AddHandler .Fields.EditPurchaseOrder_DeliveryCheckInButton.Click, AddressOf .BusinessLogic.EDITPURCHASEORDER_DELIVERYCHECKINBUTTON_Click
                AddHandler .Fields.Main_EditSalesOrderButton.Click, AddressOf .BusinessLogic.MAIN_EDITSALESORDERBUTTON_Click
                AddHandler .Fields.Main_EditPurchaseOrderButton.Click, AddressOf .BusinessLogic.MAIN_EDITPURCHASEORDERBUTTON_Click
                AddHandler .Fields.Main_EditBondedPickListButton.Click, AddressOf .BusinessLogic.MAIN_EDITBONDEDPICKLISTBUTTON_Click
                AddHandler .Fields.PurchaseOrderLine_AddPurchaseOrderLineButton.Click, AddressOf .BusinessLogic.PURCHASEORDERLINE_ADDPURCHASEORDERLINEBUTTON_Click
                AddHandler .Fields.DeliveryOrderLine_AddDeliveryOrderLineButton.Click, AddressOf .BusinessLogic.DELIVERYORDERLINE_ADDDELIVERYORDERLINEBUTTON_Click
                AddHandler .Fields.PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.Click, AddressOf .BusinessLogic.PURCHASEORDERCREDITLINE_ADDPURCHASEORDERCREDITLINEBUTTON_Click
                AddHandler .Fields.PurchaseOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_ButtonClick
                AddHandler .Fields.PurchaseOrderLineGrid.GridChanged, AddressOf .BusinessLogic.PurchaseOrderLineGrid_GridChanged
                ' The grid's Leave event is reached through a cast to the Windows Forms Control
                ' type. If the grid is not a Control, CType throws InvalidCastException here, and
                ' the handlers after this line are never attached.
                AddHandler CType(.Fields.PurchaseOrderLineGrid, System.Windows.Forms.Control).Leave, AddressOf .BusinessLogic.PurchaseOrderLineGrid_Leave
                AddHandler .Fields.PurchaseOrderLineGrid.RowClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_RowClick
                AddHandler .Fields.PurchaseOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.PurchaseOrderLineGrid_RowDoubleClick
                AddHandler .Fields.DeliveryOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.DeliveryOrderLineGrid_ButtonClick
                AddHandler .Fields.DeliveryOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.DeliveryOrderLineGrid_RowDoubleClick
                AddHandler .Fields.PurchaseOrderCreditLineGrid.ButtonClick, AddressOf .BusinessLogic.PurchaseOrderCreditLineGrid_ButtonClick
                AddHandler .Fields.PurchaseOrderCreditLineGrid.RowDoubleClick, AddressOf .BusinessLogic.PurchaseOrderCreditLineGrid_RowDoubleClick
                AddHandler .Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AdminNoteTextBox.TextChanged, AddressOf .BusinessLogic.AdminNoteTextBox_TextChanged
                ' The date picker field is cast to the CloudStreet DateTimePicker type to reach
                ' its ValueChanged event. A field of any other type makes CType throw at
                ' construction, leaving the last handler unattached.
                AddHandler CType(.Fields.ScheduledDeliveryDateDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateDatePicker_ValueChanged
                AddHandler .Fields.SupplierNoteTextBox.TextChanged, AddressOf .BusinessLogic.SupplierNoteTextBox_TextChanged
            End With
        End Sub
    End Class

End Namespace
