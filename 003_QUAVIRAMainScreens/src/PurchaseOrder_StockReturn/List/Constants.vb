' Filter data, grid tab, grid and one grid button key for this list screen.
Namespace PurchaseOrder_StockReturn.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITPURCHASEORDERLINE_STOCKRETURNBUTTON As String = "GRID_EDITPURCHASEORDERLINE_STOCKRETURNBUTTON"

End Module
End Namespace
