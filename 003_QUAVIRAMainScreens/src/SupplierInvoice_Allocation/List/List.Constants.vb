' String keys for the supplier invoice allocation list, with a single grid delete button key.
Namespace SupplierInvoice_Allocation.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
    End Module

End Namespace
