' String keys for the supplier invoice balance details: one tab, two grids whose values are mixed
' case, and one button key.
Namespace SupplierInvoice_Balance.Details

    Module Constants
        Public Const TAB_MAIN As String = "Main"
        Public Const PURCHASEORDER_UNALLOCATEDGRID As String = "PurchaseOrder_UnallocatedGrid"
        Public Const SUPPLIERINVOICE_UNALLOCATEDGRID As String = "SupplierInvoice_UnallocatedGrid"

        ''' <summary>
        ''' This key's prefix matches the PURCHASEORDER_UNALLOCATEDGRID constant in upper case.
        ''' </summary>
        Public Const PURCHASEORDER_UNALLOCATEDGRID_EDITPURCHASEORDERBUTTON As String = "PURCHASEORDER_UNALLOCATEDGRID_EDITPURCHASEORDERBUTTON"
    End Module

End Namespace
