' Keys for a stock list screen: filter data, grid tab and grid, refresh and export buttons, and
' seven GRID_ buttons. This is a separate namespace from StockLocation.List, so the identical
' names do not clash.
Namespace Stock_Location.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const REFRESHCURRENTSTOCKBUTTON As String = "REFRESHCURRENTSTOCKBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    ''' <summary>
    ''' Six of the seven grid keys are VIEW actions; only GRID_EDITPRODUCTBUTTON is an edit.
    ''' </summary>
    Public Const GRID_VIEWSTOCK_TOTALBUTTON As String = "GRID_VIEWSTOCK_TOTALBUTTON"

    Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"

    Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"

    Public Const GRID_VIEWSUPPLIERPRICEBUTTON As String = "GRID_VIEWSUPPLIERPRICEBUTTON"

    Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"

    Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"

    Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
End Module
End Namespace
