' Supplies the keys for three tabs, one grid and two groups of buttons: header-level ones without
' a prefix and row-level ones whose names start with GRID_, matching the GRID constant's name.
Namespace BondedPickList.Details

Friend Module Constants

    ''' <summary>
    ''' Same value as the FILTER_DATA constant in the List modules, so any comparison by value
    ''' treats them as one key.
    ''' </summary>
    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_NOTES As String = "Notes"
    Public Const TAB_BONDEDPICKLISTREPORT As String = "BondedPickListReport"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' Each button value is the constant's own name, so renaming a constant without changing its
    ''' string leaves the two out of step.
    ''' </summary>
    Public Const CONFIRMBONDEDSTOCKPICKLISTBUTTON As String = "CONFIRMBONDEDSTOCKPICKLISTBUTTON"
    Public Const DISCARDBONDEDSTOCKPICKLISTBUTTON As String = "DISCARDBONDEDSTOCKPICKLISTBUTTON"
    Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"
    Public Const EDITPURCHASEORDERBUTTON As String = "EDITPURCHASEORDERBUTTON"
    Public Const EDITSALESORDERBUTTON As String = "EDITSALESORDERBUTTON"

    ''' <summary>
    ''' ADDBONDEDPICKLISTBUTTON has the same value as its namesake in BondedPickList.List.
    ''' </summary>
    Public Const ADDBONDEDPICKLISTBUTTON As String = "ADDBONDEDPICKLISTBUTTON"
    Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"
    Public Const GRID_EDITBONDEDPICKLISTITEMBUTTON As String = "GRID_EDITBONDEDPICKLISTITEMBUTTON"

#End Region

End Module

End Namespace
