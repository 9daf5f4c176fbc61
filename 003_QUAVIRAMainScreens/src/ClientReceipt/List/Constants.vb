' Keys for filter data, the grid tab and control, add buttons for receipts and payments, an export
' button, and four grid-row edit buttons.
Namespace ClientReceipt.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDCLIENTRECEIPTBUTTON As String = "ADDCLIENTRECEIPTBUTTON"
    Public Const ADDCLIENTPAYMENTBUTTON As String = "ADDCLIENTPAYMENTBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITCLIENTRECEIPTBUTTON As String = "GRID_EDITCLIENTRECEIPTBUTTON"
    Public Const GRID_EDITCLIENTPAYMENTBUTTON As String = "GRID_EDITCLIENTPAYMENTBUTTON"
    ''' <summary>
    ''' The _ADJUSTMENT suffix matches the ClientReceipt_Adjustment namespace by name; its add
    ''' counterpart, MAIN_ADDCLIENTRECEIPT_ADJUSTMENTBUTTON, is declared in
    ''' ClientReceipt_Balance.Details.
    ''' </summary>
    Public Const GRID_EDITCLIENTRECEIPT_ADJUSTMENTBUTTON As String = "GRID_EDITCLIENTRECEIPT_ADJUSTMENTBUTTON"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

#End Region

End Module

End Namespace
