' Filter data, grid tab, grid and three GRID_ edit button keys for this dispatch list screen.
Namespace SalesOrder_Dispatch.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

    Public Const GRID_EDITSALESORDER_DISPATCHBUTTON As String = "GRID_EDITSALESORDER_DISPATCHBUTTON"

    Public Const GRID_EDITSALESORDERLINE_DISPATCHBUTTON As String = "GRID_EDITSALESORDERLINE_DISPATCHBUTTON"

End Module
End Namespace
