' Filter, tab and grid keys with one export button and one grid-row delete button.
Namespace ClientReceipt_Allocation.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    ''' <summary>
    ''' Same value as GRID_DELETEBUTTON in Colour.List.
    ''' </summary>
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module

End Namespace
