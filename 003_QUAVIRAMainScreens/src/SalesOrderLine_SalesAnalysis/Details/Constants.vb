' Keys for a details screen with a grid tab and an email address tab, a grid for each, filter
' data, two export buttons and six GRID_ edit buttons.
Namespace SalesOrderLine_SalesAnalysis.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const TAB_SALESANALYSIS_EMAILADDRESS As String = "SalesAnalysis_EmailAddress"

    ''' <summary>
    ''' Shares "Grid" with TAB_GRID, while the email grid key below is its tab text plus "Grid".
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const SALESANALYSIS_EMAILADDRESSGRID As String = "SalesAnalysis_EmailAddressGrid"

    Public Const EXPORTSALESANALYSISBUTTON As String = "EXPORTSALESANALYSISBUTTON"

    Public Const EXPORTEMAILLISTBUTTON As String = "EXPORTEMAILLISTBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

    ''' <summary>
    ''' The six edit keys cover the order, the credit line and four named line kinds; none names a
    ''' plain sales order line editor.
    ''' </summary>
    Public Const GRID_EDITSALESORDERLINE_GIFTVOUCHERBUTTON As String = "GRID_EDITSALESORDERLINE_GIFTVOUCHERBUTTON"

    Public Const GRID_EDITSALESORDERCREDITLINEBUTTON As String = "GRID_EDITSALESORDERCREDITLINEBUTTON"

    Public Const GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON As String = "GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON"

    Public Const GRID_EDITSALESORDERLINE_BONDEDBUTTON As String = "GRID_EDITSALESORDERLINE_BONDEDBUTTON"

    Public Const GRID_EDITSALESORDERLINE_BROKINGBUTTON As String = "GRID_EDITSALESORDERLINE_BROKINGBUTTON"
End Module
End Namespace
