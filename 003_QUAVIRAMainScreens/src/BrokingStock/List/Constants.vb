' Keys for filter data, the grid tab and control, add and export buttons, and four grid-row
' buttons.
Namespace BrokingStock.List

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
    ''' The _ADD, _MOVE and _REMOVE suffixes match the BrokingStock_Add, BrokingStock_Move and
    ''' BrokingStock_Remove editor namespaces by name.
    ''' </summary>
    Public Const ADDBROKINGSTOCK_ADDBUTTON As String = "ADDBROKINGSTOCK_ADDBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITBROKINGSTOCK_MOVEBUTTON As String = "GRID_EDITBROKINGSTOCK_MOVEBUTTON"
    Public Const GRID_EDITBROKINGSTOCK_REMOVEBUTTON As String = "GRID_EDITBROKINGSTOCK_REMOVEBUTTON"
    Public Const GRID_VIEWSTOCK_MOVEMENTBUTTON As String = "GRID_VIEWSTOCK_MOVEMENTBUTTON"
    Public Const GRID_VIEWBROKINGCLIENTPRICEBUTTON As String = "GRID_VIEWBROKINGCLIENTPRICEBUTTON"

#End Region

End Module

End Namespace
