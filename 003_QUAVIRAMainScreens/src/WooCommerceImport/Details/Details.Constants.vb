' String keys for the WooCommerce import details: filter data, main and event log tab keys, an
' import log grid and an event log grid, an import button key, and button keys on each grid. The
' event log tab, grid and edit button keys have the same values as those in
' WooCommerceExport.Details. A string-keyed lookup therefore treats them as the same keys in both
' modules.
Namespace WooCommerceImport.Details

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_EVENTLOG_WOOCOMMERCE As String = "EventLog_WooCommerce"

        Public Const WOOCOMMERCEIMPORT_LOGGRID As String = "WooCommerceImport_LogGrid"
        Public Const EVENTLOG_WOOCOMMERCEGRID As String = "EventLog_WooCommerceGrid"

        Public Const IMPORTBUTTON As String = "IMPORTBUTTON"

        ''' <summary>
        ''' Each of these four keys starts with WOOCOMMERCEIMPORT_LOGGRID_, the upper-case form of
        ''' the import log grid value.
        ''' </summary>
        Public Const WOOCOMMERCEIMPORT_LOGGRID_EDITSALESORDERBUTTON As String = "WOOCOMMERCEIMPORT_LOGGRID_EDITSALESORDERBUTTON"
        Public Const WOOCOMMERCEIMPORT_LOGGRID_ADDSALESORDERBUTTON As String = "WOOCOMMERCEIMPORT_LOGGRID_ADDSALESORDERBUTTON"
        Public Const WOOCOMMERCEIMPORT_LOGGRID_EDITCLIENTBUTTON As String = "WOOCOMMERCEIMPORT_LOGGRID_EDITCLIENTBUTTON"
        Public Const WOOCOMMERCEIMPORT_LOGGRID_ERRORMESSAGEBUTTON As String = "WOOCOMMERCEIMPORT_LOGGRID_ERRORMESSAGEBUTTON"

        Public Const EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON"
    End Module

End Namespace
