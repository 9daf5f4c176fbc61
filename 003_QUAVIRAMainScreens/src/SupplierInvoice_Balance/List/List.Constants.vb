' String keys for the supplier invoice balance list: filter data, tab and grid keys, and one grid
' edit button key.
Namespace SupplierInvoice_Balance.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const GRID_EDITSUPPLIERINVOICE_BALANCEBUTTON As String = "GRID_EDITSUPPLIERINVOICE_BALANCEBUTTON"
    End Module

End Namespace
