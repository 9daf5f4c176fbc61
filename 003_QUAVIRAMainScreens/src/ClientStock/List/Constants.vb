' Keys for filter data, the grid tab and control, refresh and export buttons, and four grid-row
' buttons.
Namespace ClientStock.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const REFRESHCLIENTSTOCKBUTTON As String = "REFRESHCLIENTSTOCKBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    ''' <summary>
    ''' Mirrors by name GRID_VIEWCLIENTSTOCKBUTTON in BondedStock.List.
    ''' </summary>
    Public Const GRID_VIEWBONDEDSTOCKBUTTON As String = "GRID_VIEWBONDEDSTOCKBUTTON"

    Public Const GRID_EDITCLIENTSTOCKBUTTON As String = "GRID_EDITCLIENTSTOCKBUTTON"
    ''' <summary>
    ''' The _DUTYONLY variant parallels GRID_EDITBONDEDSTOCK_DUTYONLYBUTTON in BondedStock.List.
    ''' </summary>
    Public Const GRID_EDITCLIENTSTOCK_DUTYONLYBUTTON As String = "GRID_EDITCLIENTSTOCK_DUTYONLYBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

#End Region

End Module

End Namespace
