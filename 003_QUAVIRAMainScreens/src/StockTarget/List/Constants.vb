' Filter data, grid tab, grid, add and export buttons, and two GRID_ buttons (edit and delete) for
' the stock target list screen.
Namespace StockTarget.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDSTOCKTARGETBUTTON As String = "ADDSTOCKTARGETBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITSTOCKTARGETBUTTON As String = "GRID_EDITSTOCKTARGETBUTTON"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
