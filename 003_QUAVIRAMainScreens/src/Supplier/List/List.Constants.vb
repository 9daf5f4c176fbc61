' String keys for the supplier list: filter data, tab and grid keys, add and export-to-Excel
' button keys, and one grid edit button key.
Namespace Supplier.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSUPPLIERBUTTON As String = "ADDSUPPLIERBUTTON"
        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"

        Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"
    End Module

End Namespace
