' String keys for the WooCommerce export details: one event log tab, its grid, export and sync
' preview button keys, and an edit button key on the event log grid.
Namespace WooCommerceExport.Details

    Module Constants
        Public Const TAB_EVENTLOG_WOOCOMMERCE As String = "EventLog_WooCommerce"

        Public Const EVENTLOG_WOOCOMMERCEGRID As String = "EventLog_WooCommerceGrid"

        Public Const EXPORTTOWEBBUTTON As String = "EXPORTTOWEBBUTTON"
        Public Const SYNCPREVIEWBUTTON As String = "SYNCPREVIEWBUTTON"

        ''' <summary>
        ''' The prefix matches EVENTLOG_WOOCOMMERCEGRID in upper case, and the same key and value
        ''' appear in WooCommerceImport.Details.
        ''' </summary>
        Public Const EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON"
    End Module

End Namespace
