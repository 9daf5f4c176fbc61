' String keys for the voucher number list: filter data, tab and grid keys, an export button key,
' and grid button keys for a client receipt and a sales order.
Namespace VoucherNo.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_VIEWCLIENTRECEIPTBUTTON As String = "GRID_VIEWCLIENTRECEIPTBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    End Module

End Namespace
