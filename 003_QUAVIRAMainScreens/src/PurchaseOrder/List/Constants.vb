' Collects the string keys for a purchase order list screen: filter data, grid tab, grid, two
' unprefixed buttons and two GRID_ buttons. Each button key's text is exactly its constant name.
Namespace PurchaseOrder.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same text as TAB_GRID, so only the constant name tells the two apart.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDPURCHASEORDERBUTTON As String = "ADDPURCHASEORDERBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON As String = "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"

    Public Const GRID_EDITPURCHASEORDERBUTTON As String = "GRID_EDITPURCHASEORDERBUTTON"

End Module
End Namespace
