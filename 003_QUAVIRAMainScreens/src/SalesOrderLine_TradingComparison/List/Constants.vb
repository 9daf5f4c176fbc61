' Filter data, main tab, grid and two export button keys; this list uses TAB_MAIN rather than
' TAB_GRID.
Namespace SalesOrderLine_TradingComparison.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"

    Public Const EXPORTEXCELREPORTBUTTON As String = "EXPORTEXCELREPORTBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
End Module
End Namespace
