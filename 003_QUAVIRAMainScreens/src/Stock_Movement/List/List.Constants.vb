' String keys for the stock movement list: filter data, tab and grid keys, one export button, and
' grid button keys named for sales orders, credits, purchase orders, picklists and stocktakes.
Namespace Stock_Movement.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        ''' <summary>
        ''' Each grid button key starts with GRID_ and its value repeats its constant name.
        ''' </summary>
        Public Const GRID_EDITSALESORDER_CREDITBUTTON As String = "GRID_EDITSALESORDER_CREDITBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"
        Public Const GRID_EDITPICKLISTBUTTON As String = "GRID_EDITPICKLISTBUTTON"
        Public Const GRID_EDITBONDEDPICKLISTBUTTON As String = "GRID_EDITBONDEDPICKLISTBUTTON"
        Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"
    End Module

End Namespace
