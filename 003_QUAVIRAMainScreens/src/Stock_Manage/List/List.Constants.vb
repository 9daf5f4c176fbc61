' String keys for the stock management list screen: a filter data key, tab and grid keys, toolbar
' button keys and per-row grid button keys. The module has no access modifier, so it is Friend,
' and its Public constants reach only code in the same assembly. Their values are fixed into each
' caller at compile time.
Namespace Stock_Manage.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        ''' <summary>
        ''' TAB_GRID and GRID both hold "Grid", so any lookup keyed by the string alone cannot tell
        ''' the tab from the grid.
        ''' </summary>
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSTOCK_ADDBUTTON As String = "ADDSTOCK_ADDBUTTON"
        Public Const REFRESHCURRENTSTOCKBUTTON As String = "REFRESHCURRENTSTOCKBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_VIEWSTOCK_TOTALBUTTON As String = "GRID_VIEWSTOCK_TOTALBUTTON"
        Public Const GRID_VIEWSTOCK_LOCATIONBUTTON As String = "GRID_VIEWSTOCK_LOCATIONBUTTON"
        Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
        Public Const GRID_VIEWSUPPLIERPRICEBUTTON As String = "GRID_VIEWSUPPLIERPRICEBUTTON"
        Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"
        Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"
        Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
        Public Const GRID_EDITSTOCK_MOVEBUTTON As String = "GRID_EDITSTOCK_MOVEBUTTON"
        Public Const GRID_EDITSTOCK_SCRAPBUTTON As String = "GRID_EDITSTOCK_SCRAPBUTTON"
        Public Const GRID_EDITSTOCK_CORRECTIONBUTTON As String = "GRID_EDITSTOCK_CORRECTIONBUTTON"
    End Module

End Namespace
