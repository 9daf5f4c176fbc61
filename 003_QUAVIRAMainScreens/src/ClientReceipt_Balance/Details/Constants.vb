' Keys for one tab holding two unallocated-item grids, an adjustment add button and a sales order
' edit button.
Namespace ClientReceipt_Balance.Details

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

    Public Const CLIENTRECEIPT_UNALLOCATEDGRID As String = "ClientReceipt_UnallocatedGrid"
    Public Const SALESORDER_UNALLOCATEDGRID As String = "SalesOrder_UnallocatedGrid"

#End Region

#Region " Buttons "
    Public Const MAIN_ADDCLIENTRECEIPT_ADJUSTMENTBUTTON As String = "MAIN_ADDCLIENTRECEIPT_ADJUSTMENTBUTTON"
    ''' <summary>
    ''' The prefix is the full grid key name, SALESORDER_UNALLOCATEDGRID, rather than the plain
    ''' GRID_.
    ''' </summary>
    Public Const SALESORDER_UNALLOCATEDGRID_EDITSALESORDERBUTTON As String = "SALESORDER_UNALLOCATEDGRID_EDITSALESORDERBUTTON"

#End Region

End Module

End Namespace
