' Keys for the GRNI list screen's filter data, tab, grid and buttons, plus its screen name and
' display title.
Namespace PurchaseOrder_GRNIAnalysis.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    ''' <summary>
    ''' Matches this module's namespace path as a dotted string.
    ''' </summary>
    Public Const ScreenName As String = "PurchaseOrder_GRNIAnalysis.List"
    Public Const ScreenTitle As String = "GRNI Analysis"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"

End Module
End Namespace
