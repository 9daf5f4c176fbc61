' Filter, tab and grid keys, an export button, and two GRID_-prefixed row buttons for viewing
' stock and deleting.
Namespace BrokingClientPrice.List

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

    Public Const GRID_VIEWBROKINGSTOCKBUTTON As String = "GRID_VIEWBROKINGSTOCKBUTTON"
    ''' <summary>
    ''' Same value as GRID_DELETEBUTTON in ClientReceipt_Allocation.List and Colour.List.
    ''' </summary>
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module

End Namespace
