' Keys for three tabs, receipt and sales order grids, four header buttons, and three edit buttons
' whose names begin with their grid key.
Namespace ClientStatement.Details

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_ORDERS As String = "Orders"
    Public Const TAB_CLIENTSTATEMENTREPORT As String = "ClientStatementReport"

#End Region

#Region " Controls "

    Public Const CLIENTSTATEMENTRECEIPTGRID As String = "ClientStatementReceiptGrid"
    Public Const CLIENTSTATEMENTSALESORDERGRID As String = "ClientStatementSalesOrderGrid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' Has no GRID_ prefix; the grid-row form, GRID_EDITCLIENTRECEIPT_BALANCEBUTTON, is declared in
    ''' ClientReceipt_Balance.List.
    ''' </summary>
    Public Const EDITCLIENTRECEIPT_BALANCEBUTTON As String = "EDITCLIENTRECEIPT_BALANCEBUTTON"
    Public Const UPDATECLIENTSTATEMENTBUTTON As String = "UPDATECLIENTSTATEMENTBUTTON"
    ''' <summary>
    ''' Shares its value with DELETEBUTTON in Client.Details.
    ''' </summary>
    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    ''' <summary>
    ''' EMAILCLIENTSTATEMENTBUTTON appears in no other module here.
    ''' </summary>
    Public Const EMAILCLIENTSTATEMENTBUTTON As String = "EMAILCLIENTSTATEMENTBUTTON"

    Public Const CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTRECEIPTBUTTON As String = "CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTRECEIPTBUTTON"
    Public Const CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTPAYMENTBUTTON As String = "CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTPAYMENTBUTTON"
    Public Const CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON As String = "CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON"

#End Region

End Module

End Namespace
