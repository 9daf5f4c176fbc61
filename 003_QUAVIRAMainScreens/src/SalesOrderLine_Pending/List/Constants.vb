' Filter data, grid tab, grid and a single grid button key for this list screen.
Namespace SalesOrderLine_Pending.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
End Module
End Namespace
