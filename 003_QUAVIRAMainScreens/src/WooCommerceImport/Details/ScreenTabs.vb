Namespace WooCommerceImport.Details

    ''' <summary>
    ''' The tab names BusinessLogic compares with the selected tab (a class, so the names stay
    ''' qualified and do not hide the silos of the same name).
    ''' </summary>
    Friend NotInheritable Class ScreenTabs
        Public Const Main As String = TAB_MAIN
        Public Const EventLog_WooCommerce As String = TAB_EVENTLOG_WOOCOMMERCE
    End Class

End Namespace
