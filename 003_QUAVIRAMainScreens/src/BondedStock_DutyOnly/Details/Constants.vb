' Keys for one tab and one grid whose row buttons cover purchase orders and their lines, in plain
' and duty forms. Unlike the sibling Details modules, it declares no FILTER_DATA.
Namespace BondedStock_DutyOnly.Details

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"
    Public Const GRID_EDITPURCHASEORDERLINEBUTTON As String = "GRID_EDITPURCHASEORDERLINEBUTTON"
    Public Const GRID_EDITDUTYPURCHASEORDERBUTTON As String = "GRID_EDITDUTYPURCHASEORDERBUTTON"
    Public Const GRID_EDITDUTYPURCHASEORDERLINEBUTTON As String = "GRID_EDITDUTYPURCHASEORDERLINEBUTTON"

#End Region

End Module

End Namespace
