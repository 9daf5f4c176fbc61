' Keys for a main tab and a report tab, one grid, and three GRID_-prefixed row buttons.
Namespace ClientInvoiceSummary.Details

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_CLIENTINVOICESUMMARYREPORT As String = "ClientInvoiceSummaryReport"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' Shares the report name with TAB_CLIENTINVOICESUMMARYREPORT above.
    ''' </summary>
    Public Const GRID_VIEWCLIENTINVOICESUMMARYREPORTBUTTON As String = "GRID_VIEWCLIENTINVOICESUMMARYREPORTBUTTON"
    ''' <summary>
    ''' The _PROCESS suffix matches the ClientInvoiceSummary_Process namespace by name.
    ''' </summary>
    Public Const GRID_EDITCLIENTINVOICESUMMARY_PROCESSBUTTON As String = "GRID_EDITCLIENTINVOICESUMMARY_PROCESSBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

#End Region

End Module

End Namespace
