' String keys for the stock total list: filter data, tab and grid keys, three toolbar button keys
' and nine grid button keys. Several keys hold the same values as keys in Stock_Manage.List, such
' as REFRESHCURRENTSTOCKBUTTON and the location, price, product, target and movement grid keys. A
' key compared as a plain string therefore reads the same in both modules.
Namespace Stock_Total.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        ''' <summary>
        ''' TAB_GRID and GRID share the value "Grid", as they do in the other list modules.
        ''' </summary>
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"
        Public Const REFRESHCURRENTSTOCKBUTTON As String = "REFRESHCURRENTSTOCKBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_VIEWSTOCK_LOCATIONBUTTON As String = "GRID_VIEWSTOCK_LOCATIONBUTTON"
        Public Const GRID_VIEWSTOCK_MANAGEBUTTON As String = "GRID_VIEWSTOCK_MANAGEBUTTON"
        Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
        Public Const GRID_VIEWSUPPLIERPRICEBUTTON As String = "GRID_VIEWSUPPLIERPRICEBUTTON"
        Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"
        Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"
        Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
        Public Const GRID_VIEWSALESORDERLINE_PENDINGBUTTON As String = "GRID_VIEWSALESORDERLINE_PENDINGBUTTON"
        Public Const GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON As String = "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
    End Module

End Namespace
