' Keys for one tab with a grid and five GRID_-prefixed row buttons for orders, order lines and
' pick lists.
Namespace ClientStock.Details

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' The button values match those in BondedStock.Details one for one.
    ''' </summary>
    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"
    Public Const GRID_EDITPURCHASEORDERLINEBUTTON As String = "GRID_EDITPURCHASEORDERLINEBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_EDITSALESORDERLINE_BONDEDBUTTON As String = "GRID_EDITSALESORDERLINE_BONDEDBUTTON"
    Public Const GRID_EDITBONDEDPICKLISTBUTTON As String = "GRID_EDITBONDEDPICKLISTBUTTON"

#End Region

End Module

End Namespace
