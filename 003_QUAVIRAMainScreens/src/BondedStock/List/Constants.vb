' Keys for filter data, the grid tab and control, one export button and seven GRID_-prefixed row
' buttons.
Namespace BondedStock.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' EXPORTREPORTBUTTON has no GRID_ prefix, unlike every other button key in this module.
    ''' </summary>
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_VIEWCLIENTSTOCKBUTTON As String = "GRID_VIEWCLIENTSTOCKBUTTON"
    Public Const GRID_EDITBONDEDSTOCKBUTTON As String = "GRID_EDITBONDEDSTOCKBUTTON"
    ''' <summary>
    ''' The _DUTYONLY suffix keeps this value distinct from GRID_EDITBONDEDSTOCKBUTTON above.
    ''' </summary>
    Public Const GRID_EDITBONDEDSTOCK_DUTYONLYBUTTON As String = "GRID_EDITBONDEDSTOCK_DUTYONLYBUTTON"
    Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
    Public Const GRID_EDITPRODUCTPRICEBUTTON As String = "GRID_EDITPRODUCTPRICEBUTTON"
    Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"
    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"

#End Region

End Module

End Namespace
