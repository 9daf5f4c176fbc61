' Keys for a details screen's main tab, grid, filter data, and its add, back and two GRID_
' buttons.
Namespace Region.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' Unlike the list screens, this grid's text differs from the tab key "Main".
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDREGIONBUTTON As String = "ADDREGIONBUTTON"

    Public Const EDITNAVIGATEBACKBUTTON As String = "EDITNAVIGATEBACKBUTTON"

    Public Const GRID_VIEWCHILDREGIONBUTTON As String = "GRID_VIEWCHILDREGIONBUTTON"

    Public Const GRID_EDITREGIONBUTTON As String = "GRID_EDITREGIONBUTTON"
End Module
End Namespace
