' Filter data, grid tab, grid, an export button and one grid view button key for the aged stock
' list screen.
Namespace Stock_AgedReport.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_VIEWSTOCK_LOCATIONBUTTON As String = "GRID_VIEWSTOCK_LOCATIONBUTTON"


End Module
End Namespace
