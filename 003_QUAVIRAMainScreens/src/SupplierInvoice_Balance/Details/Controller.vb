Namespace SupplierInvoice_Balance.Details

''' <summary>
''' Wires the screen's button and grid events to BusinessLogic handlers. It reads config.Fields and
''' config.BusinessLogic, so both must be built first.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Each call attaches new handlers, and this class never removes them, so building a second
    ''' Controller on the same config makes every event below run its handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)

        ' Each AddressOf binds to the BusinessLogic object held at this moment, so assigning a new
        ' config.BusinessLogic afterwards leaves these events calling the old one.
        With config

            'Button OnClick Events
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            'Grid Events
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.ButtonClick, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_ButtonClick
            ' The purchase order grid gets six handlers, including ButtonClick and RowDoubleClick,
            ' which the supplier invoice grid below does not get.
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.GridChanged, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_GridChanged
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.Leave, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_Leave
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.CellValueChanged, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_CellValueChanged
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.RowClick, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_RowClick
            AddHandler .Fields.PurchaseOrder_UnallocatedGrid.RowDoubleClick, AddressOf .BusinessLogic.PurchaseOrder_UnallocatedGrid_RowDoubleClick
            ' This constructor wires no ButtonClick or RowDoubleClick handler for the supplier
            ' invoice grid, so those events reach no BusinessLogic method through this class.
            AddHandler .Fields.SupplierInvoice_UnallocatedGrid.GridChanged, AddressOf .BusinessLogic.SupplierInvoice_UnallocatedGrid_GridChanged
            AddHandler .Fields.SupplierInvoice_UnallocatedGrid.Leave, AddressOf .BusinessLogic.SupplierInvoice_UnallocatedGrid_Leave
            AddHandler .Fields.SupplierInvoice_UnallocatedGrid.CellValueChanged, AddressOf .BusinessLogic.SupplierInvoice_UnallocatedGrid_CellValueChanged
            AddHandler .Fields.SupplierInvoice_UnallocatedGrid.RowClick, AddressOf .BusinessLogic.SupplierInvoice_UnallocatedGrid_RowClick

        End With

    End Sub

End Class
End Namespace
