' Filter data, grid tab, grid, one export button and one grid edit button key for this list
' screen.
Namespace SalesOrderLine_ShortQty.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

End Module
End Namespace
