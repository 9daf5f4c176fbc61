' Filter data, grid tab, grid and five button keys for the sales order list screen; two of the
' buttons carry the GRID_ prefix.
Namespace SalesOrder.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"

    Public Const ADDSALESORDER_GENERATEBUTTON As String = "ADDSALESORDER_GENERATEBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_VIEWCLIENTRECEIPTBUTTON As String = "GRID_VIEWCLIENTRECEIPTBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

End Module
End Namespace
